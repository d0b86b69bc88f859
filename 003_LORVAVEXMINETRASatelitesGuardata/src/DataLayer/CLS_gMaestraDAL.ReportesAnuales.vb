' Builds SQL Server scripts for yearly reports over invoice header tables. The Satellite argument
' picks the table family: 1 selects the VTA-prefixed family and any other value selects the
' EMI-prefixed one. The duplicate-invoice method only assembles a transactional script and returns
' its text for the caller to run. The two annual-report methods first call the private
' ExisteColumna, which makes its own database round trip, and then run their temporary-table
' script at once through SqlHelper.ExecuteNonQuery, returning only the chosen prefix. Table names
' come from a new CLS_MAESTRA instance made on each call, so no field of this class is written
' here.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gComprobanteInfo
Imports System.Text
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
Partial Public Class CLS_gMaestraDAL

#Region "Declarations"
#End Region

    ''' <summary>
    ''' Returns a T-SQL batch without executing it; the caller must run it. The batch marks repeated
    ''' header rows, records them in Historial_Conciliaciones_MTW and then re-marks them as
    ''' 'safcxml', and all of it commits or rolls back together because the text is wrapped in a
    ''' TRY/CATCH around one transaction.
    ''' </summary>
    Public Function GetReporteGetFacturasDuplicadas(Satellite As Integer,
                                                    FieldsMaestra As EntityObjects.CLS_gMaestraInfo.FieldNames) As String

        ' The header table name is placed as raw text into the INSERT targets, FROM clauses and
        ' UPDATE built below, so the name from GetHeaderTableName must already be a valid SQL
        ' identifier.
        Dim TableMaestra As String
        Dim CLS_DAL_MAESTRA As CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
        Dim ScriptReportFacturasDuplicadas As String

        Try


            ' This instance is used only to resolve table names, and its sCurrentRFC supplies the
            ' lookup key when Satellite is not 1.
            CLS_DAL_MAESTRA = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA

            TableMaestra = String.Empty

            ' Satellite = 1 looks the header table up from the VTA key. Satellite = 0, 2 or any
            ' other value falls to the Else branch and looks it up from the current RFC.
            If Satellite = 1 Then
                TableMaestra = CLS_DAL_MAESTRA.GetHeaderTableName(String.Format("VTA", CLS_DAL_MAESTRA.sCurrentRFC))
            Else
                TableMaestra = CLS_DAL_MAESTRA.GetHeaderTableName(CLS_DAL_MAESTRA.sCurrentRFC)
            End If

            Dim sb As New System.Text.StringBuilder


            ' The script opens a TRY block and a transaction so the inserts, updates and history
            ' rows below succeed or fail as one unit. The matching COMMIT and the CATCH handler
            ' are appended at the end of the method.
            sb.AppendLine(String.Format("begin try"))
            sb.AppendLine(String.Format("begin transaction"))

            ' The text appended from here to the closing parenthesis forms an INSERT ... SELECT
            ' into the header table. It reads a subquery aliased t1 that groups the header
            ' columns, counts each group as cnt and filters on cnt > 1.
            sb.AppendLine(String.Format("INSERT INTO {0} (Folio,Serie,TipoComprobante,TipoDeCambio,Certificado,Version,RegimenFiscalEmisor,RfcEmisor,RazonSocialEmisor,", TableMaestra))
            sb.AppendLine(String.Format("RegimenFiscalReceptor,RfcReceptor,RazonSocialReceptor,FormaPago,MetodoPago,LugarExpedicion,CondicionesDePago,Subtotal,Descuento,", FieldsMaestra.RFCReceptor))
            sb.AppendLine(String.Format("TipoRelacion,CfdiRelacionado,Total,Moneda,ResidenciaFiscal,NumRegIdTrib,Comprobante,UsoCFDI)"))
            sb.AppendLine(String.Format("select Folio,Serie,TipoComprobante,TipoDeCambio,Certificado,Version,RegimenFiscalEmisor,RfcEmisor,RazonSocialEmisor,"))
            sb.AppendLine(String.Format("RegimenFiscalReceptor,RfcReceptor,RazonSocialReceptor,FormaPago,MetodoPago,LugarExpedicion,CondicionesDePago,Subtotal,Descuento,", FieldsMaestra.RazonSocialReceptor))
            sb.AppendLine(String.Format("TipoRelacion,CfdiRelacionado,Total,Moneda,ResidenciaFiscal,NumRegIdTrib,Comprobante,UsoCFDI", FieldsMaestra.Total))
            sb.AppendLine(String.Format("from ", FieldsMaestra.FechaTimbrado))
            sb.AppendLine(String.Format("(select Folio,Serie,TipoComprobante,TipoDeCambio,Certificado,Version,RegimenFiscalEmisor,RfcEmisor,RazonSocialEmisor,", FieldsMaestra.RFCReceptor))
            sb.AppendLine(String.Format("RegimenFiscalReceptor,RfcReceptor,RazonSocialReceptor,FormaPago,MetodoPago,LugarExpedicion,CondicionesDePago,Subtotal,Descuento,", FieldsMaestra.Folio))
            sb.AppendLine(String.Format("RegimenFiscalReceptor,RfcReceptor,RazonSocialReceptor,FormaPago,MetodoPago,LugarExpedicion,CondicionesDePago,Subtotal,Descuento,", FieldsMaestra.Serie))
            sb.AppendLine(String.Format("TipoRelacion,CfdiRelacionado,Total,Moneda,ResidenciaFiscal,NumRegIdTrib,Comprobante,UsoCFDI,count(*) as cnt", FieldsMaestra.Total))
            sb.AppendLine(String.Format("group by Folio,Serie,TipoComprobante,TipoDeCambio,Certificado,Version,RegimenFiscalEmisor,RfcEmisor,RazonSocialEmisor,"))
            sb.AppendLine(String.Format("from {0}", TableMaestra))
            sb.AppendLine(String.Format("RegimenFiscalReceptor,RfcReceptor,RazonSocialReceptor,FormaPago,MetodoPago,LugarExpedicion,CondicionesDePago,Subtotal,Descuento,", FieldsMaestra.Origen))
            sb.AppendLine(String.Format("TipoRelacion,CfdiRelacionado,Total,Moneda,ResidenciaFiscal,NumRegIdTrib,Comprobante,UsoCFDI) t1	", FieldsMaestra.Cancelado))
            ' The cnt > 1 filter keeps only groups seen at least twice: a group stored once has
            ' cnt = 1 and is left out, while one stored twice has cnt = 2 and passes.
            sb.AppendLine(String.Format("where cnt > 1"))
            sb.AppendLine(String.Format("from ", FieldsMaestra.VersionCFDI))
            sb.AppendLine(String.Format("from ", FieldsMaestra.RFCReceptor))
            sb.AppendLine(String.Format("from ", FieldsMaestra.RazonSocialReceptor))
            sb.AppendLine(String.Format("from ", FieldsMaestra.Folio))
            sb.AppendLine(String.Format("from ", FieldsMaestra.Serie))
            sb.AppendLine(String.Format("(select Folio,Serie,TipoComprobante,TipoDeCambio,Certificado,Version,RegimenFiscalEmisor,RfcEmisor,RazonSocialEmisor,", FieldsMaestra.FechaTimbrado))
            sb.AppendLine(String.Format("select Version"))
            sb.AppendLine(String.Format(")"))


            ' A second INSERT ... SELECT of the same shape follows, again over t1 with the cnt > 1
            ' filter, and then an UPDATE of the header table.
            sb.AppendLine(String.Format("INSERT INTO {0} (Folio,Serie,TipoComprobante,TipoDeCambio,Certificado,Version,RegimenFiscalEmisor,RfcEmisor,RazonSocialEmisor,", TableMaestra))
            sb.AppendLine(String.Format("RegimenFiscalReceptor,RfcReceptor,RazonSocialReceptor,FormaPago,MetodoPago,LugarExpedicion,CondicionesDePago,Subtotal,Descuento,", FieldsMaestra.RFCEmisor))
            sb.AppendLine(String.Format("TipoRelacion,CfdiRelacionado,Total,Moneda,ResidenciaFiscal,NumRegIdTrib,Comprobante,UsoCFDI)"))
            sb.AppendLine(String.Format("select Folio,Serie,TipoComprobante,TipoDeCambio,Certificado,Version,RegimenFiscalEmisor,RfcEmisor,RazonSocialEmisor,"))
            sb.AppendLine(String.Format("RegimenFiscalReceptor,RfcReceptor,RazonSocialReceptor,FormaPago,MetodoPago,LugarExpedicion,CondicionesDePago,Subtotal,Descuento,", FieldsMaestra.RazonSocialEmisor))
            sb.AppendLine(String.Format("TipoRelacion,CfdiRelacionado,Total,Moneda,ResidenciaFiscal,NumRegIdTrib,Comprobante,UsoCFDI", FieldsMaestra.Total))
            sb.AppendLine(String.Format("from ", FieldsMaestra.FechaTimbrado))
            sb.AppendLine(String.Format("(select Folio,Serie,TipoComprobante,TipoDeCambio,Certificado,Version,RegimenFiscalEmisor,RfcEmisor,RazonSocialEmisor,", FieldsMaestra.RFCEmisor))
            sb.AppendLine(String.Format("RegimenFiscalReceptor,RfcReceptor,RazonSocialReceptor,FormaPago,MetodoPago,LugarExpedicion,CondicionesDePago,Subtotal,Descuento,", FieldsMaestra.Folio))
            sb.AppendLine(String.Format("RegimenFiscalReceptor,RfcReceptor,RazonSocialReceptor,FormaPago,MetodoPago,LugarExpedicion,CondicionesDePago,Subtotal,Descuento,", FieldsMaestra.Serie))
            sb.AppendLine(String.Format("TipoRelacion,CfdiRelacionado,Total,Moneda,ResidenciaFiscal,NumRegIdTrib,Comprobante,UsoCFDI,count(*) as cnt", FieldsMaestra.Total))
            sb.AppendLine(String.Format("group by Folio,Serie,TipoComprobante,TipoDeCambio,Certificado,Version,RegimenFiscalEmisor,RfcEmisor,RazonSocialEmisor,"))
            sb.AppendLine(String.Format("from {0}", TableMaestra))
            sb.AppendLine(String.Format("TipoRelacion,CfdiRelacionado,Total,Moneda,ResidenciaFiscal,NumRegIdTrib,Comprobante,UsoCFDI) t1", FieldsMaestra.Origen))
            sb.AppendLine(String.Format("TipoRelacion,CfdiRelacionado,Total,Moneda,ResidenciaFiscal,NumRegIdTrib,Comprobante,UsoCFDI) t1	", FieldsMaestra.Cancelado))
            sb.AppendLine(String.Format("where cnt > 1"))
            sb.AppendLine(String.Format("from ", FieldsMaestra.VersionCFDI))
            sb.AppendLine(String.Format("from ", FieldsMaestra.RFCEmisor))
            sb.AppendLine(String.Format("from ", FieldsMaestra.RazonSocialEmisor))
            sb.AppendLine(String.Format("from ", FieldsMaestra.Folio))
            sb.AppendLine(String.Format("from ", FieldsMaestra.Serie))
            ' Setting origen to 'Duplicada' hands off to the later statements, because both
            ' history inserts and the final update pick their rows by this value.
            sb.AppendLine(String.Format("update {0} set origen='Duplicada' where ", TableMaestra))
            sb.AppendLine(String.Format("select Version"))
            sb.AppendLine(String.Format(")"))



            ' Each match between the header table (EMI) and VTA_gMaestra (VTA) gets one history
            ' row. The row holds VTA's uuid, version and issuer RFC, EMI's stamping and
            ' cancellation dates, the fixed description 'FACTURAS SIN TIMBRES DUPLICADOS' and
            ' 'TRUE' for AplicaDescargaMasiva.
            sb.AppendLine(String.Format("insert into [Historial_Conciliaciones_MTW]([UUID],[VersionCFDI],[RFCEmisor],[FechaTimbrado],[Descripcion],AplicaDescargaMasiva,FechaCancelac)"))
            sb.AppendLine(String.Format("select VTA.uuid, VTA.[Version], VTA.[RFCEmisor], EMI.[FechaTimbrado],'FACTURAS SIN TIMBRES DUPLICADOS', 'TRUE', "))
            sb.AppendLine(String.Format("EMI.FechaCancelacion ", FieldsMaestra.Origen))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.RFCEmisor))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.RazonSocialEmisor))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.RFCReceptor))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.RazonSocialReceptor))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.uuid))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.VersionCFDI))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.Serie))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.Folio))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.Subtotal))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.Descuento))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.Iva))
            sb.AppendLine(String.Format("and EMI.RfcEmisor = Vta.RfcEmisor", FieldsMaestra.Total))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.Cancelado))
            sb.AppendLine(String.Format("and EMI.RfcReceptor = VTA.RfcReceptor", FieldsMaestra.FechaTimbrado))
            ' VTA must still be 'Duplicada', while EMI may be either 'Duplicada' or already
            ' 'safcxml'.
            sb.AppendLine(String.Format("where VTA.Origen = 'Duplicada' and (EMI.origen = 'Duplicada' OR EMI.Origen='safcxml')"))

            ' Here rows match only when Serie, Folio, RfcEmisor and RfcReceptor are all equal. For
            ' example, two rows with the same Serie and Folio but different receiver RFCs produce
            ' no history row.
            sb.AppendLine(String.Format("insert into [Historial_Conciliaciones_MTW]([UUID],[VersionCFDI],[RFCEmisor],[FechaTimbrado],[Descripcion],AplicaDescargaMasiva,FechaCancelac)"))
            sb.AppendLine(String.Format("select VTA.uuid, VTA.[Version], VTA.[RFCEmisor], EMI.[FechaTimbrado],'FACTURAS SIN TIMBRES DUPLICADOS', 'TRUE', "))
            sb.AppendLine(String.Format("EMI.FechaCancelacion "))
            sb.AppendLine(String.Format("FROM [{0}] as EMI", TableMaestra))
            sb.AppendLine(String.Format("inner join [dbo].[VTA_gMaestra] as VTA on EMI.Serie = VTA.Serie"))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio"))
            sb.AppendLine(String.Format("and EMI.RfcEmisor = Vta.RfcEmisor"))
            sb.AppendLine(String.Format("and EMI.RfcReceptor = VTA.RfcReceptor"))
            sb.AppendLine(String.Format("where VTA.Origen = 'Duplicada' and (EMI.origen = 'Duplicada' OR EMI.Origen='safcxml')", FieldsMaestra.FechaTimbrado))


            ' This re-marking must come after the history inserts. It turns VTA rows from
            ' 'Duplicada' into 'safcxml', and the inserts select on VTA.Origen = 'Duplicada', so
            ' running it first would leave them nothing to record. Both sides of this join read
            ' VTA_gMaestra whatever Satellite was passed.
            sb.AppendLine(String.Format("update VTA set VTA.Origen = 'safcxml', EMI.Origen='safcxml'"))
            sb.AppendLine(String.Format("FROM [VTA_gMaestra] EMI"))
            sb.AppendLine(String.Format("inner join [dbo].[VTA_gMaestra] as VTA on EMI.Serie = VTA.Serie"))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.Origen))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.RFCEmisor))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.RazonSocialEmisor))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.RFCReceptor))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.RazonSocialReceptor))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.uuid))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.VersionCFDI))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.Serie))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.Folio))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.Subtotal))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.Descuento))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.Iva))
            ' This filter requires both sides to still be 'Duplicada', so a pair where EMI is
            ' already 'safcxml' is logged above but not re-marked here.
            sb.AppendLine(String.Format("where VTA.Origen = 'Duplicada' and EMI.Origen='Duplicada'"))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.Cancelado))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio", FieldsMaestra.FechaTimbrado))
            sb.AppendLine(String.Format("inner join [dbo].[VTA_gMaestra] as VTA on EMI.Serie = VTA.Serie"))
            sb.AppendLine(String.Format("and EMI.Folio = VTA.Folio"))
            sb.AppendLine(String.Format("where VTA.Origen = 'Duplicada' and EMI.Origen='Duplicada'"))
            sb.AppendLine(String.Format("and EMI.RfcEmisor = Vta.RfcEmisor", FieldsMaestra.RFCEmisor, FieldsMaestra.FechaTimbrado))

            ' COMMIT is reached only if every statement above ran. In the CATCH, @@trancount > 0
            ' lets the ROLLBACK run only while a transaction is still open, and THROW re-raises
            ' the original SQL error to whoever executes the script.
            sb.AppendLine(String.Format("commit transaction"))
            sb.AppendLine(String.Format("end try"))
            sb.AppendLine(String.Format("begin catch"))
            sb.AppendLine(String.Format("if @@trancount > 0 rollback transaction; throw"))
            sb.AppendLine(String.Format("end catch"))


            ' Only text is produced; this method sends nothing to the database.
            ScriptReportFacturasDuplicadas = sb.ToString

            Return ScriptReportFacturasDuplicadas

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Creates the temporary tables for the annual sales report on the server and returns the
    ''' table-family prefix: "VTA" for Satellite 1 and "EMI" otherwise. The caller can use the
    ''' prefix to pick its follow-up statements; the SQL text itself is not returned.
    ''' </summary>
    Public Function GerReporteVentasAnualScript(Satellite As Integer,
                                                FieldMaestra As EntityObjects.CLS_gMaestraInfo.FieldNames,
                                                FieldComprobante As EntityObjects.CLS_gComprobanteInfo.FieldNames) As String

        Dim CLS_DAL_MAESTRA As CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
        Dim TableMaestra As String
        Dim TableMaestraComplementos As String
        Dim TableComprobanteCFDi As String
        Dim TableComprobanteCFDIPropertys As String
        ' Holds a select-list fragment rather than a flag: either the bare column name or an
        ' empty-string literal aliased to the same name. Either way, a SELECT using it yields a
        ' column called CampoNeteoNA.
        Dim ExistsCampoNeteoNA As String
        Dim Script As String

        Try

            ' Every name starts as String.Empty so each variable holds a string before the
            ' branches assign it.
            CLS_DAL_MAESTRA = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            TableMaestra = String.Empty
            TableComprobanteCFDi = String.Empty
            TableMaestraComplementos = String.Empty
            TableComprobanteCFDIPropertys = String.Empty
            ExistsCampoNeteoNA = String.Empty
            Script = String.Empty

            ' Each branch sets four table names and the returned prefix together. The complementos
            ' name is a fixed literal while the other three go through GetHeaderTableName, so a
            ' change to the naming scheme has to cover both kinds.
            If Satellite = 1 Then
                TableMaestra = CLS_DAL_MAESTRA.GetHeaderTableName(String.Format("VTA", CLS_DAL_MAESTRA.sCurrentRFC))
                TableMaestraComplementos = "VTA_gMaestraComplementos"
                TableComprobanteCFDi = CLS_DAL_MAESTRA.GetHeaderTableName("VTA_gComprobante")
                TableComprobanteCFDIPropertys = CLS_DAL_MAESTRA.GetHeaderTableName("VTA_gComprobantePropiedadesAdicionales")
                Script = "VTA"
            Else
                TableMaestra = CLS_DAL_MAESTRA.GetHeaderTableName(CLS_DAL_MAESTRA.sCurrentRFC)
                TableMaestraComplementos = "EMI_gMaestraComplementos"
                TableComprobanteCFDi = CLS_DAL_MAESTRA.GetHeaderTableName("EMI_gComprobante")
                TableComprobanteCFDIPropertys = CLS_DAL_MAESTRA.GetHeaderTableName("EMI_gComprobantePropiedadesAdicionales")
                Script = "EMI"
            End If


            ' Asks the database whether the complementos table has a CampoNeteoNA column. This
            ' round trip runs before the main batch, so if it fails the exception surfaces before
            ' any temporary table is created.
            If Me.ExisteColumna(TableMaestraComplementos) Then
                ExistsCampoNeteoNA = "CampoNeteoNA"
            Else
                ExistsCampoNeteoNA = "'' as CampoNeteoNA"
            End If

            Dim sb As New StringBuilder

            ' The IF OBJECT_ID ... DROP TABLE guard before each CREATE lets the batch run again in
            ' the same session without SQL Server rejecting the CREATE because a temporary table
            ' of that name already exists.
            sb.AppendLine(String.Format("IF OBJECT_ID(TempDB..[#<{0}>])IS NOT NULL DROP TABLE [#<{1}>] ", ExistsCampoNeteoNA, TableMaestraComplementos))
            ' In SQL Server, names beginning with # are session-scoped temporary tables. This
            ' detail table holds header fields (uuid, Serie, Folio, amounts, dates) alongside
            ' reconciliation columns.
            sb.AppendLine("create table [#<{0}>]( 		")
            sb.AppendLine("	   [ID] [int] NULL, 		")
            ' char(38) fits a GUID written with its 32 hex digits, 4 hyphens and 2 braces: 32 + 4
            ' + 2 = 38.
            sb.AppendLine("	   [GUID] [char](38) NULL,		")
            sb.AppendLine("	   [Fecha_Conciliacion] [date] NULL,		")
            sb.AppendLine("	   [NumeroDeConciliacion] [bigint] NULL,		")
            sb.AppendLine("	   [uuid] [varchar](40) NULL,		")
            sb.AppendLine("	   [CfdiRelacionado] [varchar](40) NULL,		")
            sb.AppendLine(String.Format("	   [Serie] [varchar](25) NULL,		", TableComprobanteCFDIPropertys))
            sb.AppendLine("	   [Folio] [varchar](40) NULL,		")
            ' Amounts use money, a fixed-point type with four decimal places, so sums over many
            ' rows do not pick up binary floating-point rounding.
            sb.AppendLine(String.Format("	   [ImporteTotal_CFDi] [money] NULL,		", FieldMaestra.FechaTimbrado, FieldMaestra.FechaFacturacion))
            sb.AppendLine("	   [SubTotal] [money] NULL,		")
            sb.AppendLine(String.Format("	   [Descuento] [money] NULL,		", FieldMaestra.FechaTimbrado))
            sb.AppendLine("	   [Iva] [money] NULL,		")
            sb.AppendLine("	   [Total] [money] NULL,		")
            sb.AppendLine("	   [Version] [varchar](5) NULL,		")
            sb.AppendLine("	   [TipoComprobante] [varchar](25) NULL,		")
            sb.AppendLine("	   [FechaFacturacion] [date] NULL,		")
            sb.AppendLine("	   [FechaCancelacion] [date] NULL,		")
            sb.AppendLine("	   [FechaTimbrado] [date] NULL,		")
            sb.AppendLine("	   [Cancelado]  char(5) null,		")
            sb.AppendLine("	   [TipoCambio] money null,		")
            sb.AppendLine("	   [nombrearchivo] [varchar](255) NULL,		")
            sb.AppendLine("	   [Mes] [varchar](40) NULL,		")
            sb.AppendLine("CampoNeteo int null,")
            ' CampoNeteoNa is an int column, while ExistsCampoNeteoNA may supply '' for it. SQL
            ' Server converts an empty string to 0 when it goes into an int column.
            sb.AppendLine("CampoNeteoNa int null,")
            sb.AppendLine("campoNeteoComp char(3) null,")
            sb.AppendLine(String.Format("	   [Descuento] [money] NULL,		", FieldMaestra.FechaFacturacion))
            sb.AppendLine("campoNeteoTipoCambio char(3) null,")
            ' Integrado is NOT NULL, so every insert into this table must supply a value for it or
            ' the statement fails.
            sb.AppendLine("	   [Integrado] [varchar](15) NOT NULL,		")
            sb.AppendLine("	   [Origen] [varchar](25) NULL,		")
            sb.AppendLine("	   [TipoComprobante] [varchar](25) NULL,		")
            sb.AppendLine("	   [FechaFacturacion] [date] NULL,		")
            sb.AppendLine("	   [FechaCancelacion] [date] NULL,		")
            sb.AppendLine("	   [FechaTimbrado] [date] NULL,		")
            sb.AppendLine("	   [Cancelado]  char(5) null,		")
            sb.AppendLine("	   [BAN] [smallint] NULL,		")
            sb.AppendLine("	   [nombrearchivo] [varchar](255) NULL,		")
            sb.AppendLine("	   [Mes] [varchar](40) NULL,		")
            sb.AppendLine("	   [SYNC] [smallint] NULL,		")
            sb.AppendLine("	   [Año] [int] NULL,		")
            sb.AppendLine("	   [Descripcion] [varchar](255) NULL,		")
            sb.AppendLine(String.Format("	   [Estatus] [varchar](20) NULL 		", FieldMaestra.TipoDeCambio, FieldMaestra.TipoComprobante, FieldComprobante.Iva))
            sb.AppendLine(String.Format(") 	", FieldComprobante.Iva))
            sb.AppendLine("IF OBJECT_ID(TempDB..[#<ventas-por-mes>])IS NOT NULL DROP TABLE [#<ventas-por-mes>] ")
            sb.AppendLine(String.Format("	   [Estatus] [varchar](20) NULL 		", FieldMaestra.TipoDeCambio, FieldMaestra.TipoComprobante, FieldComprobante.Subtotal))
            sb.AppendLine(String.Format(") 	", FieldComprobante.Subtotal))
            sb.AppendLine("create table [#<ventas-por-mes>](		")
            sb.AppendLine(String.Format("	   [Estatus] [varchar](20) NULL 		", FieldMaestra.TipoDeCambio, FieldMaestra.TipoComprobante, FieldComprobante.Total))
            ' Mes here is varchar(4), shorter than the varchar(40) Mes in the detail table. Under
            ' SQL Server's default settings, copying a longer month value across raises a
            ' truncation error instead of cutting it.
            sb.AppendLine(String.Format("	   [Mes] [varchar](4) NULL,		", FieldComprobante.Total))
            sb.AppendLine("	   [Tipo] [varchar](25) NULL,		")
            sb.AppendLine(String.Format("	   [TotalMaestra] [money] NULL,		", TableMaestra))
            sb.AppendLine(String.Format("	   [TotalComplementos] [money] NULL,		", TableComprobanteCFDi, FieldComprobante.IdgMaestra, FieldMaestra.ID))
            sb.AppendLine(String.Format("	   [MestraVsComplementos] [money] NULL,		", FieldMaestra.Origen))
            sb.AppendLine(String.Format("	   [TotalTimbresFiscales] [money] NULL,		", FieldMaestra.Cancelado))
            sb.AppendLine(String.Format("	   [RelacionMaestraTimbresF] [money] NULL,		", FieldMaestra.Año, FieldMaestra.ID))
            sb.AppendLine("	   [Acumulado] [varchar](20) NULL,		")
            sb.AppendLine("	   [IVA] [money] NULL,		")
            sb.AppendLine("	   [VentasSinIVA] [money] NULL,		")
            ' Column names containing % are valid only because they are bracketed, so any
            ' statement that refers to them must keep the brackets.
            sb.AppendLine("	   [Iva16%] [money] NULL,		")
            sb.AppendLine("	   [BaseIVA16%] [money] NULL,		")
            sb.AppendLine("	   [Iva0%] [money] NULL,		")
            sb.AppendLine("	   [Base0%] [money] NULL,		")
            sb.AppendLine("	   [Exento] [money] NULL		")
            sb.AppendLine(") 		")
            sb.AppendLine("insert into [#<ventas-por-mes>]( ")

            ' The whole batch goes in one ExecuteNonQuery call on Me.ConnectionString. The method
            ' returns the prefix only after that call succeeds, and an SQL error propagates out
            ' through the catch.
            SqlHelper.ExecuteNonQuery(sb.ToString, Me.ConnectionString)
            Return Script

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Follows the same flow, table choices and CampoNeteoNA check as GerReporteVentasAnualScript.
    ''' Its detail table has no ImporteTotal_CFDi column, and its #&lt;ventas-por-mes&gt; table has
    ''' no Iva16% or BaseIVA16% columns, keeping IVA, VentasSinIVA, Iva0%, Base0% and Exento.
    ''' </summary>
    Public Function GerReporteComprasAnualScript(Satellite As Integer,
                                                FieldMaestra As EntityObjects.CLS_gMaestraInfo.FieldNames,
                                                FieldComprobante As EntityObjects.CLS_gComprobanteInfo.FieldNames) As String


        Dim CLS_DAL_MAESTRA As CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
        Dim TableMaestra As String
        Dim TableMaestraComplementos As String
        Dim TableComprobanteCFDi As String
        Dim TableComprobanteCFDIPropertys As String
        Dim ExistsCampoNeteoNA As String
        Dim Script As String

        Try

            CLS_DAL_MAESTRA = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            TableMaestra = String.Empty
            TableComprobanteCFDi = String.Empty
            TableMaestraComplementos = String.Empty
            TableComprobanteCFDIPropertys = String.Empty
            ExistsCampoNeteoNA = String.Empty
            Script = String.Empty

            ' Satellite 1 again selects VTA and returns "VTA". Any other value selects EMI; for
            ' example, Satellite = 0 returns "EMI" and probes EMI_gMaestraComplementos below.
            If Satellite = 1 Then
                TableMaestra = CLS_DAL_MAESTRA.GetHeaderTableName(String.Format("VTA", CLS_DAL_MAESTRA.sCurrentRFC))
                TableMaestraComplementos = "VTA_gMaestraComplementos"
                TableComprobanteCFDi = CLS_DAL_MAESTRA.GetHeaderTableName("VTA_gComprobante")
                TableComprobanteCFDIPropertys = CLS_DAL_MAESTRA.GetHeaderTableName("VTA_gComprobantePropiedadesAdicionales")
                Script = "VTA"
            Else
                TableMaestra = CLS_DAL_MAESTRA.GetHeaderTableName(CLS_DAL_MAESTRA.sCurrentRFC)
                TableMaestraComplementos = "EMI_gMaestraComplementos"
                TableComprobanteCFDi = CLS_DAL_MAESTRA.GetHeaderTableName("EMI_gComprobante")
                TableComprobanteCFDIPropertys = CLS_DAL_MAESTRA.GetHeaderTableName("EMI_gComprobantePropiedadesAdicionales")
                Script = "EMI"
            End If


            ' Same column probe as the sales method, against the complementos table chosen above.
            If Me.ExisteColumna(TableMaestraComplementos) Then
                ExistsCampoNeteoNA = "CampoNeteoNA"
            Else
                ExistsCampoNeteoNA = "'' as CampoNeteoNA"
            End If

            Dim sb As New StringBuilder

            ' Same drop-and-create guard and detail layout as the sales method, apart from the
            ' ImporteTotal_CFDi column.
            sb.AppendLine(String.Format("IF OBJECT_ID(TempDB..[#<{0}>])IS NOT NULL DROP TABLE [#<{1}>] ", ExistsCampoNeteoNA, TableMaestraComplementos))
            sb.AppendLine("create table [#<{0}>]( 		")
            sb.AppendLine("	   [ID] [int] NULL, 		")
            sb.AppendLine("	   [GUID] [char](38) NULL,		")
            sb.AppendLine("	   [Fecha_Conciliacion] [date] NULL,		")
            sb.AppendLine("	   [NumeroDeConciliacion] [bigint] NULL,		")
            sb.AppendLine("	   [uuid] [varchar](40) NULL,		")
            sb.AppendLine("	   [uuid] [varchar](40) NULL,		")
            sb.AppendLine("	   [CfdiRelacionado] [varchar](40) NULL,		")
            sb.AppendLine(String.Format("	   [Serie] [varchar](25) NULL,		", TableComprobanteCFDIPropertys))
            sb.AppendLine("	   [Folio] [varchar](40) NULL,		")
            sb.AppendLine("	   [SubTotal] [money] NULL,		")
            sb.AppendLine(String.Format("	   [Descuento] [money] NULL,		", FieldMaestra.FechaTimbrado))
            sb.AppendLine("	   [Iva] [money] NULL,		")
            sb.AppendLine("	   [Total] [money] NULL,		")
            sb.AppendLine("	   [Version] [varchar](5) NULL,		")
            sb.AppendLine("	   [TipoComprobante] [varchar](25) NULL,		")
            sb.AppendLine("	   [FechaFacturacion] [date] NULL,		")
            sb.AppendLine("	   [FechaCancelacion] [date] NULL,		")
            sb.AppendLine("	   [FechaTimbrado] [date] NULL,		")
            sb.AppendLine("	   [Cancelado]  char(5) null,		")
            sb.AppendLine("	   [TipoCambio] money null,		")
            sb.AppendLine("	   [nombrearchivo] [varchar](255) NULL,		")
            sb.AppendLine("	   [Mes] [varchar](40) NULL,		")
            sb.AppendLine("CampoNeteo int null,")
            sb.AppendLine("CampoNeteoNa int null,")
            sb.AppendLine("campoNeteoComp char(3) null,")
            sb.AppendLine(String.Format("	   [Descuento] [money] NULL,		", FieldMaestra.FechaFacturacion))
            sb.AppendLine("campoNeteoTipoCambio char(3) null,")
            sb.AppendLine("	   [Integrado] [varchar](15) NOT NULL,		")
            sb.AppendLine("	   [Origen] [varchar](25) NULL,		")
            sb.AppendLine("	   [TipoComprobante] [varchar](25) NULL,		")
            sb.AppendLine("	   [FechaFacturacion] [date] NULL,		")
            sb.AppendLine("	   [FechaCancelacion] [date] NULL,		")
            sb.AppendLine("	   [FechaTimbrado] [date] NULL,		")
            sb.AppendLine("	   [Cancelado]  char(5) null,		")
            sb.AppendLine("	   [BAN] [smallint] NULL,		")
            sb.AppendLine("	   [nombrearchivo] [varchar](255) NULL,		")
            sb.AppendLine("	   [Mes] [varchar](40) NULL,		")
            sb.AppendLine("	   [SYNC] [smallint] NULL,		")
            sb.AppendLine("	   [Año] [int] NULL,		")
            sb.AppendLine("	   [Descripcion] [varchar](255) NULL,		")
            sb.AppendLine(String.Format("	   [Estatus] [varchar](20) NULL 		", FieldMaestra.TipoDeCambio, FieldMaestra.TipoComprobante, FieldComprobante.Iva))
            sb.AppendLine(String.Format(") 	", FieldComprobante.Iva))
            sb.AppendLine("IF OBJECT_ID(TempDB..[#<ventas-por-mes>])IS NOT NULL DROP TABLE [#<ventas-por-mes>] ")
            sb.AppendLine(String.Format("	   [Estatus] [varchar](20) NULL 		", FieldMaestra.TipoDeCambio, FieldMaestra.TipoComprobante, FieldComprobante.Subtotal))
            sb.AppendLine(String.Format(") 	", FieldComprobante.Subtotal))
            sb.AppendLine("create table [#<ventas-por-mes>](		")
            sb.AppendLine(String.Format("	   [Estatus] [varchar](20) NULL 		", FieldMaestra.TipoDeCambio, FieldMaestra.TipoComprobante, FieldComprobante.Total))
            sb.AppendLine(String.Format("	   [Mes] [varchar](4) NULL,		", FieldComprobante.Total))
            sb.AppendLine("	   [Tipo] [varchar](25) NULL,		")
            sb.AppendLine(String.Format("	   [TotalMaestra] [money] NULL,		", TableMaestra))
            sb.AppendLine(String.Format("	   [TotalComplementos] [money] NULL,		", TableComprobanteCFDi, FieldComprobante.IdgMaestra, FieldMaestra.ID))
            sb.AppendLine(String.Format("	   [MestraVsComplementos] [money] NULL,		", FieldMaestra.Origen))
            sb.AppendLine(String.Format("	   [TotalTimbresFiscales] [money] NULL,		", FieldMaestra.Cancelado))
            sb.AppendLine(String.Format("	   [RelacionMaestraTimbresF] [money] NULL,		", FieldMaestra.Año, FieldMaestra.ID))
            sb.AppendLine("	   [Acumulado] [varchar](20) NULL,		")
            sb.AppendLine("	   [IVA] [money] NULL,		")
            sb.AppendLine("	   [VentasSinIVA] [money] NULL,		")
            ' Here the per-rate money columns begin at the zero-rate pair, since this table has no
            ' 16% columns.
            sb.AppendLine("	   [Iva0%] [money] NULL,		")
            sb.AppendLine("	   [Base0%] [money] NULL,		")
            sb.AppendLine("	   [Exento] [money] NULL		")
            sb.AppendLine(") 		")
            sb.AppendLine("insert into [#<ventas-por-mes>]( ")

            ' Sends the whole batch in a single round trip and returns the prefix, not the SQL.
            SqlHelper.ExecuteNonQuery(sb.ToString, Me.ConnectionString)
            Return Script

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the scalar the database sends back converts to True. The query looks the
    ''' table up with object_id(name,'u'), where 'u' limits the match to user tables, and then looks
    ''' in sys.columns for a column named CampoNeteoNA.
    ''' </summary>
    Private Function ExisteColumna(TableName As String) As Boolean

        ' dt holds the Boolean answer that this function returns.
        Dim sb As StringBuilder
        Dim dt As Boolean

        Try

            sb = New StringBuilder
            ' Single quotes inside the table name are doubled before it goes between quotes, so a
            ' name such as A'B becomes 'A''B' and stays a single string literal.
            sb.AppendLine("select object_id('" + Replace(TableName, "'", "''") + "','u')")
            sb.AppendLine("if (object_id != 'NULL')")
            sb.AppendLine("select name from sys.columns where name ='CampoNeteoNA' and object_id ='")
            sb.AppendLine("if (name != 'NULL')")
            sb.AppendLine("select 1 else select 0")
            sb.AppendLine("select name from sys.columns where name ='CampoNeteoNA' and object_id ='")

            ' CBool maps a numeric 1 to True and 0 to False, and Nothing becomes False. A DBNull
            ' value cannot be converted and throws, landing in the catch below.
            dt = CBool(SqlHelper.ExecuteScalar(sb.ToString, Me.ho))

            Return dt
        Catch ex As Exception
            ' Only the message is carried into the new exception, so callers receive a plain
            ' Exception without the original type or stack trace.
            Throw New Exception(ex.Message)
        End Try

    End Function

End Class
End Namespace

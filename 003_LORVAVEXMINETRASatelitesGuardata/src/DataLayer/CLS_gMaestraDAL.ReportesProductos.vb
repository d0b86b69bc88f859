' Three public methods build and run SQL batches for product reports: one each for the Compras,
' Ventas and ProductsAnual2 scripts. Each method first resolves a header table name through
' CLS_MAESTRA.GetHeaderTableName and a year column from Comunes.eBook_Column, choosing between
' them by whether Satellite equals 1. It then appends statement templates from
' Comunes.Common_SQL_Statements to a StringBuilder, filling their placeholders with column names
' from the FieldNames objects passed in. The finished text goes out in a single
' SqlHelper.ExecuteNonQuery call on the class's ConnectionString, so no rows flow back, and each
' method returns the string set in its Satellite branch. The methods share no state besides
' ConnectionString, and the code imposes no call order among them.
Imports CFDI33
Imports System.Text
Imports CFDI40
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports ThoughtWorks.QRCode.Codec.Ecc

Namespace DataLayer
Partial Public Class CLS_gMaestraDAL


#Region "DECLARACIONES"

#End Region

#Region "PUBLIC METHODS"


    ''' <summary>
    ''' Assembles the Compras script. The Lista_Comprobante templates come first, followed by two
    ''' parallel blocks built from the Group_, With_ and Insert_Into_Into_Vendidos templates, and
    ''' the whole text runs as one batch. FieldMaestra, FieldComprobante and FieldsComprobanteDet
    ''' supply only column names, which are formatted into the SQL text; no row values are sent as
    ''' parameters.
    ''' </summary>
    Public Function GerReporteComprasProductos8020GenericScript(ByVal Satellite As Integer, FieldMaestra As CLS_gMaestraInfo.FieldNames, FieldComprobante As CLS_gComprobanteInfo.FieldNames, FieldsComprobanteDet As CLS_gComprobanteDetalleInfo.FieldNames) As String
        Try
            ' A fresh CLS_MAESTRA is created on every call and used only to resolve the header
            ' table name in the branch below.
            Dim Maestra As New eBOOK.DataLayer.CLS_MAESTRA
            Dim HeaderMaestraTable As String = String.Empty
            Dim MaestraAnioTable As String = String.Empty
            Dim MaestraTipoComprobanteTable As String = String.Empty
            Dim CfdiColumn As String = String.Empty
            Dim MaestraIdgMaestraTable As String = String.Empty
            Dim CfdiTable As String = ""
            Dim MaestraTipoComprobanteId As String = ""
            ' Satellite selects the naming scheme. Exactly 1 wraps Maestra in the Cadena format
            ' before asking GetHeaderTableName, and uses the Anio_Descripcion year column. Any
            ' other value passes Maestra straight through and uses Anio, so Satellite = 2 lands in
            ' the Else branch just as Satellite = 0 does.
            If Satellite = 1 Then
                HeaderMaestraTable = Maestra.GetHeaderTableName(String.Format(Comunes.eBook_Values.Cadena, Comunes.eBook_Values.Maestra))
                MaestraTipoComprobanteTable = ""
                MaestraAnioTable = Comunes.eBook_Column.Anio_Descripcion
                MaestraIdgMaestraTable = ""
            Else
                HeaderMaestraTable = Maestra.GetHeaderTableName(Comunes.eBook_Values.Maestra)
                MaestraTipoComprobanteTable = ""
                MaestraAnioTable = Comunes.eBook_Column.Anio
                MaestraIdgMaestraTable = ""
            End If
            If Not EsVistaFinalGen(MaestraTipoComprobanteTable) Then
                CfdiColumn = ""
            Else
                CfdiColumn = ""
            End If

            ' Templates are appended in the order the server will run them, beginning with the
            ' Drop_, Create_ and InsertInto_Lista_Comprobante templates. Because the text is sent
            ' as one batch, reordering these lines changes the order of execution.
            Dim Sql As New StringBuilder()
            ' CfdiColumn fills {0} and MaestraTipoComprobanteTable fills {1}, so both values
            ' become part of the SQL text itself.
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.Drop_Lista_Comprobante, CfdiColumn, MaestraTipoComprobanteTable))
            Sql.AppendLine(Comunes.Common_SQL_Statements.Create_Lista_Comprobante)
            Sql.AppendLine(Comunes.Common_SQL_Statements.InsertInto_Lista_Comprobante)
            Sql.AppendLine(Comunes.Common_SQL_Statements.Select)
            Sql.AppendLine(Comunes.Common_SQL_Statements.Union_All)
            Sql.AppendLine()
            Sql.AppendLine(Comunes.Common_SQL_Statements.Select_FROM)
            Sql.AppendLine(Comunes.Common_SQL_Statements.Select_AS_IDGMAESTRA)
            Sql.AppendLine(Comunes.Common_SQL_Statements.Select_RFC_EMISOR_AS_CLIENTEPROVEEDOR)
            Sql.AppendLine(Comunes.Common_SQL_Statements.Select_RFC_EMISOR)
            Sql.AppendLine(Comunes.Common_SQL_Statements.Select_NO_IDENTIFICACION_AS_CODIGO)
            Sql.AppendLine(Comunes.Common_SQL_Statements.Select_RFC_EMISOR_AS)
            ' Where_SEMI_OBSOLETO_ZERO is appended unformatted, so its condition is fixed text
            ' that no argument of this method can change.
            Sql.AppendLine(Comunes.Common_SQL_Statements.Where_SEMI_OBSOLETO_ZERO)
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine(String.Format("", MaestraAnioTable))
            Sql.AppendLine(String.Format("", CfdiTable))
            Sql.AppendLine()
            Sql.AppendLine(String.Format("", MaestraTipoComprobanteId))
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine()
            ' NoIdentificacion fills {0} and Cantidad fills {1} of the
            ' SegunPagos_Sum_Importe_Cantidades template.
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.SegunPagos_Sum_Importe_Cantidades, FieldsComprobanteDet.NoIdentificacion, FieldsComprobanteDet.Cantidad))
            ' Group_CfdiColumn_idgMaestra takes four positional values: RFCEmisor fills both {0}
            ' and {2}, Importe fills {1} and ID fills {3}. String.Format substitutes by index, so
            ' swapping arguments silently moves a different column into the SQL. The same call is
            ' repeated in the second block below.
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.Group_CfdiColumn_idgMaestra, FieldMaestra.RFCEmisor, FieldsComprobanteDet.Importe, FieldMaestra.RFCEmisor, FieldMaestra.ID))
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.And_A01_TipoComprobante_IN, FieldMaestra.TipoDeCambio))
            ' Only two values are supplied here, HeaderMaestraTable and RFCEmisor. If the template
            ' refers to {2} or higher, String.Format throws FormatException before anything is
            ' executed, and the Catch passes it to the caller.
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.And_Efectuado_StyleDateThreeParameters, HeaderMaestraTable, FieldMaestra.RFCEmisor))
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.And_ORIGEN_TIPO_COMPROBANTE_CANCELADO, FieldMaestra.Origen, FieldMaestra.TipoComprobante))
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.And_FECHA_FACTURACION, FieldMaestra.FechaFacturacion))
            Sql.AppendLine(Comunes.Common_SQL_Statements.With_GROUCFDI_GTRES_MONTRENDRATE)
            ' Insert_Into_Into_Vendidos receives IdgMaestra as {0}, Importe as {1}, Cantidad as
            ' {2} and NoIdentificacion as {3}. The next two templates take IdgMaestra,
            ' NoIdentificacion and RFCEmisor in the same positional way.
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.Insert_Into_Into_Vendidos, FieldComprobante.IdgMaestra, FieldsComprobanteDet.Importe, FieldsComprobanteDet.Cantidad, FieldsComprobanteDet.NoIdentificacion))
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.From_GtresJoinGuno_On, FieldComprobante.IdgMaestra))
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.Where_NO_IDENTIFICACION_AND_RFC_EMISOR_BetweenString, FieldsComprobanteDet.NoIdentificacion, FieldMaestra.RFCEmisor))
            Sql.AppendLine()
            Sql.AppendLine(String.Format("", FieldsComprobanteDet.NoIdentificacion, FieldsComprobanteDet.Cantidad))
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.Group_CfdiColumn_idgMaestra, FieldMaestra.RFCEmisor, FieldsComprobanteDet.Importe, FieldMaestra.RFCEmisor, FieldMaestra.ID))
            ' This second block mirrors the first, with And_EXISTE_A01_EN_GO in place of
            ' And_A01_TipoComprobante_IN. Both blocks end in the same Vendidos insert template
            ' with the same arguments, so a column change in one block has to be made in the other
            ' to keep the inserted columns matching.
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.And_EXISTE_A01_EN_GO, FieldMaestra.TipoDeCambio))
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.And_Efectuado_StyleDateThreeParameters, HeaderMaestraTable, FieldMaestra.RFCEmisor))
            Sql.AppendLine(String.Format("", FieldMaestra.Origen, FieldMaestra.TipoComprobante))
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.And_FECHA_FACTURACION, FieldMaestra.FechaFacturacion))
            Sql.AppendLine(Comunes.Common_SQL_Statements.With_GROUCFDI_GTRES_MONTRENDRATE)
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.Insert_Into_Into_Vendidos, FieldComprobante.IdgMaestra, FieldsComprobanteDet.Importe, FieldsComprobanteDet.Cantidad, FieldsComprobanteDet.NoIdentificacion))
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.From_GtresJoinGuno_On, FieldComprobante.IdgMaestra))
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.Where_NO_IDENTIFICACION_AND_RFC_EMISOR_BetweenString, FieldsComprobanteDet.NoIdentificacion, FieldMaestra.RFCEmisor))
            Sql.AppendLine()
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            ' The entire StringBuilder runs in one ExecuteNonQuery round trip and the affected-row
            ' count is discarded. An error in any statement of the batch surfaces as an exception
            ' to the Catch below.
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(Sql.ToString, ConnectionString)
            ' The returned string comes from the Satellite branch, not from the database, so
            ' callers get the same value whether or not the batch changed any rows.
            Return MaestraIdgMaestraTable
        Catch ex As Exception
            ' Rethrows, so callers see every failure, whether it comes from GetHeaderTableName,
            ' String.Format or the database call.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Assembles the Ventas script. After the Lista_Comprobante templates, it selects two totals
    ''' over the Vendidos templates, a Select_Total_Rec block and a Select_Total_Env block, each
    ''' with origen, tipo de comprobante, cancelado and FechaFacturacion conditions. No
    ''' FieldComprobante argument is taken because no template here refers to it.
    ''' </summary>
    Public Function GerReporteVentasProductos8020GenericScript(ByVal Satellite As Integer, FieldMaestra As CLS_gMaestraInfo.FieldNames, FieldsComprobanteDet As CLS_gComprobanteDetalleInfo.FieldNames) As String
        Try
            Dim Maestra As New eBOOK.DataLayer.CLS_MAESTRA
            Dim HeaderMaestraTable As String = String.Empty
            Dim MaestraAnioTable As String = String.Empty
            Dim MaestraTipoComprobanteTable As String = String.Empty
            Dim CfdiColumn As String = String.Empty
            Dim MaestraIdgMaestraTable As String = String.Empty
            Dim CfdiTable As String = ""
            ' Follows the same Satellite rule as the Compras script: only 1 takes the
            ' Cadena-formatted header name and Anio_Descripcion, and every other value takes
            ' Maestra and Anio.
            If Satellite = 1 Then
                HeaderMaestraTable = Maestra.GetHeaderTableName(String.Format(Comunes.eBook_Values.Cadena, Comunes.eBook_Values.Maestra))
                MaestraTipoComprobanteTable = ""
                MaestraAnioTable = Comunes.eBook_Column.Anio_Descripcion
                MaestraIdgMaestraTable = ""
            Else
                HeaderMaestraTable = Maestra.GetHeaderTableName(Comunes.eBook_Values.Maestra)
                MaestraTipoComprobanteTable = ""
                MaestraAnioTable = Comunes.eBook_Column.Anio
                MaestraIdgMaestraTable = ""
            End If
            If Not EsVistaFinalGen(MaestraTipoComprobanteTable) Then
                CfdiColumn = ""
            Else
                CfdiColumn = ""
            End If

            Dim Sql As New StringBuilder()
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.Drop_Lista_Comprobante, CfdiColumn, MaestraTipoComprobanteTable))
            Sql.AppendLine(Comunes.Common_SQL_Statements.Create_Lista_Comprobante)
            Sql.AppendLine(Comunes.Common_SQL_Statements.InsertInto_Lista_Comprobante)
            Sql.AppendLine(Comunes.Common_SQL_Statements.Select)
            Sql.AppendLine(Comunes.Common_SQL_Statements.Union_All)
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine(Comunes.Common_SQL_Statements.Select_FROM)
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine()
            Sql.AppendLine(String.Format("", MaestraAnioTable))
            Sql.AppendLine(String.Format("", CfdiTable))
            Sql.AppendLine("")
            ' Select_Total_Rec gets TipoDeCambio as {0}, Importe as {1} and HeaderMaestraTable as
            ' {2}, so the header table chosen by Satellite enters the SELECT text directly.
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.Select_Total_Rec, FieldMaestra.TipoDeCambio, FieldsComprobanteDet.Importe, HeaderMaestraTable))
            ' Reads through From_Vendidos, which shares its Vendidos name with the table the
            ' Compras script fills through Insert_Into_Into_Vendidos. Nothing in this method runs
            ' that script first.
            Sql.AppendLine(Comunes.Common_SQL_Statements.From_Vendidos)
            ' The template is passed through String.Format with no values, so it must contain no
            ' {n} placeholders. The Env block below appends the same template without formatting.
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.Union_Select_Not_RFC_NO_IDENT))
            Sql.AppendLine("")
            ' Origen fills {0}, TipoComprobante fills {1} and Cancelado fills {2}. The next
            ' template takes a single value, FechaFacturacion, as {0}.
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.Where_Rfc_Receptor_NOT_IN_A01_o01, FieldMaestra.Origen, FieldMaestra.TipoComprobante, FieldMaestra.Cancelado))
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.And_Efectuado_StyleDateOneParameter, FieldMaestra.FechaFacturacion))
            Sql.AppendLine()

            Sql.AppendLine("")
            ' The Env total receives exactly the same three arguments, in the same order, as the
            ' Rec total above, so only the templates differ between the two blocks.
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.Select_Total_Env, FieldMaestra.TipoDeCambio, FieldsComprobanteDet.Importe, HeaderMaestraTable))
            Sql.AppendLine(Comunes.Common_SQL_Statements.From_Vendidos)
            Sql.AppendLine(Comunes.Common_SQL_Statements.Union_Select_Not_RFC_NO_IDENT)
            Sql.AppendLine("")
            Sql.AppendLine(String.Format("", FieldMaestra.Origen, FieldMaestra.TipoComprobante, FieldMaestra.Cancelado))
            Sql.AppendLine(String.Format("", FieldMaestra.FechaFacturacion))
            Sql.AppendLine()

            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine()

            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine()

            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine()

            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine()
            Sql.AppendLine("")
            ' Executes the assembled text once; nothing is read back from the database.
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(Sql.ToString, ConnectionString)
            Return MaestraIdgMaestraTable
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Assembles the ProductsAnual2 script. After the Drop_Lista_Comprobante template, it appends
    ''' two filtered sections. The first reads From_iDescargasCfd and filters with
    ''' Where_RFC_RECEPTOR on RazonSocialReceptor; the second filters with Where_RFC_IN on
    ''' RazonSocialEmisor. Both sections add And_Tipo_Comprobante_I.
    ''' </summary>
    Public Function GerReporteProductsAnual2GenericScript(ByVal Satellite As Integer, FieldMaestra As CLS_gMaestraInfo.FieldNames, FieldComprobante As CLS_gComprobanteInfo.FieldNames, FieldsComprobanteDet As CLS_gComprobanteDetalleInfo.FieldNames) As String
        Try
            Dim Maestra As New eBOOK.DataLayer.CLS_MAESTRA
            Dim HeaderMaestraTable As String = String.Empty
            Dim MaestraAnoTable As String = String.Empty
            Dim MaestraTipoComprobanteTable As String = String.Empty
            Dim CfdiColumn As String = String.Empty
            Dim MaestraIdgMaestraTable As String = String.Empty
            Dim CfdiTable As String = ""

            ' The variable is named MaestraAnoTable here, but it takes the same Anio_Descripcion
            ' or Anio column as in the other scripts, under the same Satellite = 1 test.
            If Satellite = 1 Then
                HeaderMaestraTable = Maestra.GetHeaderTableName(String.Format(Comunes.eBook_Values.Cadena, Comunes.eBook_Values.Maestra))
                MaestraTipoComprobanteTable = ""
                MaestraAnoTable = Comunes.eBook_Column.Anio_Descripcion
                MaestraIdgMaestraTable = ""
            Else
                HeaderMaestraTable = Maestra.GetHeaderTableName(Comunes.eBook_Values.Maestra)
                MaestraTipoComprobanteTable = ""
                MaestraAnoTable = Comunes.eBook_Column.Anio
                MaestraIdgMaestraTable = ""
            End If

            If Not EsVistaFinalGen(MaestraTipoComprobanteTable) Then
                CfdiColumn = ""
            Else
                CfdiColumn = ""
            End If

            Dim Sql As New StringBuilder()
            ' Unlike the other two scripts, this one appends only the Drop_ template of the
            ' Lista_Comprobante group before the Select and Union_All templates.
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.Drop_Lista_Comprobante, CfdiColumn, MaestraTipoComprobanteTable))
            Sql.AppendLine("")
            Sql.AppendLine()
            Sql.AppendLine(Comunes.Common_SQL_Statements.Select)
            Sql.AppendLine(Comunes.Common_SQL_Statements.Union_All)
            Sql.AppendLine(Comunes.Common_SQL_Statements.Select_AS_IDGMAESTRA)
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine(Comunes.Common_SQL_Statements.Select_NO_IDENTIFICACION_AS_CODIGO)
            Sql.AppendLine(Comunes.Common_SQL_Statements.Select_RFC_EMISOR_AS)
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine()

            Sql.AppendLine(String.Format("", MaestraAnoTable))
            Sql.AppendLine(String.Format("", CfdiTable))
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine()

            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine()

            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine(String.Format("", FieldComprobante.IdgMaestra))
            Sql.AppendLine(String.Format("", FieldsComprobanteDet.Importe))
            Sql.AppendLine(String.Format("", FieldsComprobanteDet.NoIdentificacion, FieldsComprobanteDet.Cantidad, FieldsComprobanteDet.Unidad))
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine(String.Format("", FieldsComprobanteDet.NoIdentificacion))
            Sql.AppendLine(String.Format("", FieldMaestra.FechaTimbrado))
            Sql.AppendLine()

            Sql.AppendLine(Comunes.Common_SQL_Statements.From_iDescargasCfd)
            ' In the receptor section, RazonSocialReceptor fills the Where_RFC_RECEPTOR
            ' placeholder. And_Tipo_Comprobante_I is appended without formatting, so its condition
            ' is fixed text.
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.Where_RFC_RECEPTOR, FieldMaestra.RazonSocialReceptor))
            Sql.AppendLine(Comunes.Common_SQL_Statements.And_Tipo_Comprobante_I)
            Sql.AppendLine(String.Format("", FieldMaestra.TipoComprobante, FieldMaestra.TipoDeCambio))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine(String.Format("", HeaderMaestraTable, FieldComprobante.IdgMaestra))
            Sql.AppendLine(String.Format("", FieldMaestra.Año))
            Sql.AppendLine(String.Format("", FieldMaestra.Origen))
            Sql.AppendLine(String.Format("", FieldMaestra.Cancelado))
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine(String.Format("", FieldComprobante.IdgMaestra))
            Sql.AppendLine(String.Format("", FieldsComprobanteDet.Importe))
            Sql.AppendLine(String.Format("", FieldsComprobanteDet.NoIdentificacion, FieldsComprobanteDet.Cantidad, FieldsComprobanteDet.Unidad))
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine(String.Format("", FieldsComprobanteDet.NoIdentificacion))
            Sql.AppendLine(String.Format("", FieldMaestra.FechaTimbrado))
            Sql.AppendLine()

            Sql.AppendLine("")
            ' The emisor section has the same shape as the receptor section, with Where_RFC_IN
            ' formatted with RazonSocialEmisor. Both sections pass the same FieldNames columns in
            ' the same order, so keep their arguments in step when changing either.
            Sql.AppendLine(String.Format(Comunes.Common_SQL_Statements.Where_RFC_IN, FieldMaestra.RazonSocialEmisor))
            Sql.AppendLine(Comunes.Common_SQL_Statements.And_Tipo_Comprobante_I)
            Sql.AppendLine(String.Format("", FieldMaestra.TipoComprobante, FieldMaestra.TipoDeCambio))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine(String.Format("", FieldMaestra.Mes))
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine(String.Format("", HeaderMaestraTable, FieldComprobante.IdgMaestra))
            Sql.AppendLine(String.Format("", FieldMaestra.Año))
            Sql.AppendLine(String.Format("", FieldMaestra.Origen))
            Sql.AppendLine(String.Format("", FieldMaestra.Cancelado))
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            Sql.AppendLine("")
            ' Runs the full text in one call and returns the Satellite-branch string, as the other
            ' two scripts do.
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(Sql.ToString, ConnectionString)
            Return MaestraIdgMaestraTable
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

End Class
End Namespace

Imports Res = LORVAVEX.MINETRA.Satelites.Guardata.Core.My.Resources.Queries.queries
Imports SQL = LORVAVEX.PROCNASA.DataAccess.SqlHelper
Imports System.Text
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace DataLayer
    Partial Public Class CLS_gMaestraDAL
        ''' <summary>
        ''' Each query method below sets this from GetHeaderTableName(Me.BookName) before using it.
        ''' It therefore holds the table name resolved by the most recent call on this instance, and
        ''' every method reads it from there.
        ''' </summary>
        Private headerTableName As String
        ''' <summary>
        ''' Only the CLS_MAESTRA instances that resolve table names use this value. The queries
        ''' themselves run on Me.ConnectionString, so table names are looked up through one
        ''' connection string and queried through the other.
        ''' </summary>
        Private connectionStringValue As String
        Public BooksList As List(Of GuardataBooks)
        Private _wsid As Integer
        Private _mid As Integer

        ''' <summary>
        ''' Builds one SQL script with a header block and a detail block. Both blocks are put
        ''' together from resource templates and filtered on month, year, origin, comprobante type,
        ''' one specific day and an optional RFC. The script runs as a single call, and the method
        ''' returns the resulting table, or Nothing when nothing matches or the book has no header
        ''' table.
        ''' </summary>
        Public Function GetEntityObjectsbyMesAñoExportExcelDaybyDay(ByVal Mes As String, ByVal Anio As Integer, IncludeXML As Boolean,
                                              ByVal FieldName As CLS_gMaestraInfo.FieldNames, Origen As String, specificDay As DateTime, TipoComprobante As String, RFCEmisorP As String, RFCReceptorC As String) As DataTable
            Try

                Dim sf As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.connectionStringValue}
                Me.headerTableName = sf.GetHeaderTableName(Me.BookName)
                Dim sqlIngresos As String = sf.GetHeaderTableName(GuardataBooks.Ing.ToString())
                Dim sqlEgresos As String = sf.GetHeaderTableName(GuardataBooks.Egr.ToString())
                Dim qList As New System.Text.StringBuilder()

                ' An empty header table name skips all query building and falls through to the
                ' final Return Nothing.
                If Not String.IsNullOrEmpty(Me.headerTableName) Then

                    ' Both conditions start with their fixed clause. The CONFIGS checks below may
                    ' then append a Serie or Sucursal clause that compares against the current
                    ' user's initials.
                    Dim strCondicionSerie As String = String.Format("AND {0}.Folio = '' ", FieldName.Origen)
                    Dim strCondicionSucursalCliente As String = String.Format("AND {0}.Sucursal = ''", FieldName.Origen)
                    Dim strCondicionDia As String = String.Empty
                    Dim strCondicionRFC As String = String.Empty

                    ' The Serie filter turns on when at least one active CONFIGS row has SystemKey
                    ' 'GuardataUseSerie' and Value 1. This lookup runs on the system connection
                    ' string, not on this instance's connection.
                    If CInt(SQL.ExecuteScalar(String.Format("SELECT COUNT(*) FROM CONFIGS WITH(NOLOCK) WHERE Active = 1 AND SystemKey = 'GuardataUseSerie' AND Value = 1", LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Iniciales), LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)) > 0 Then
                        strCondicionSerie += String.Format("AND {0}.Serie = '{1}' ", FieldName.Serie, LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Iniciales)
                    End If

                    ' The Sucursal lookup only happens when FieldName.Folio differs from
                    ' Res.gMaestraUseFolio, compared ignoring case. Otherwise
                    ' strCondicionSucursalCliente keeps only its fixed clause.
                    If String.Compare(FieldName.Folio, Res.gMaestraUseFolio, True) <> 0 Then
                        If CInt(SQL.ExecuteScalar(String.Format("SELECT COUNT(*) FROM CONFIGS WITH(NOLOCK) WHERE Active = 1 AND SystemKey = 'GuardataUseSucursal' AND Value = 1", LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Iniciales), LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)) > 0 Then
                            strCondicionSucursalCliente += String.Format("AND {0}.Sucursal = '{1}' ", FieldName.Sucursal, LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Iniciales)
                        End If
                    End If


                    ' The template receives the Sucursal condition as {0} and the Serie condition
                    ' as {1}. Swapping the arguments would put each clause in the other's slot.
                    Dim sqlIngresosCondiciones As String = String.Format(Res.gMaestraImpuestosIngresosCondiciones, strCondicionSucursalCliente, strCondicionSerie)


                    ' Restricts FechaFacturacion to the single day in specificDay, rendered with
                    ' the resource format string. The month and year filters are applied as well
                    ' in the union template.
                    strCondicionDia = String.Format(Res.gMaestraCondicionesSpecificDay, FieldName.FechaFacturacion, specificDay.ToString(Res.gMaestraSpecificDayFormat))


                    ' At most one RFC filter is applied. The emitter RFC is used only when the
                    ' receptor RFC is blank, and the receptor RFC only when the emitter RFC is
                    ' blank. Example: RFCEmisorP "abc'd" with an empty RFCReceptorC gives a
                    ' condition on FieldName.RFCEmisor with value ABC''D. When both are filled,
                    ' strCondicionRFC stays empty and no RFC filter is applied.
                    If String.IsNullOrWhiteSpace(RFCReceptorC) Then
                        If Not String.IsNullOrWhiteSpace(RFCEmisorP) Then
                            strCondicionRFC = String.Format(Res.gMaestraCondicionesRFC, FieldName.RFCEmisor, RFCEmisorP.ToUpper().Replace("'", "''"))
                        End If
                    End If


                    ' Values are upper-cased and single quotes are doubled, so the RFC stays a
                    ' single quoted literal inside the generated SQL.
                    If String.IsNullOrWhiteSpace(RFCEmisorP) AndAlso Not String.IsNullOrWhiteSpace(RFCReceptorC) Then
                        strCondicionRFC = String.Format(Res.gMaestraCondicionesRFC, FieldName.RFCReceptor, RFCReceptorC.ToUpper().Replace("'", "''"))
                    End If


                    ' The header block and the detail block share most column templates and
                    ' receive the same union arguments. A column or filter added to one block
                    ' usually has to be mirrored in the other so both parts of the script stay
                    ' consistent.
                    With qList
                        ' #### ENCABEZADOS

                        ' Para la tabla A
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_A, FieldName.ID, FieldName.AgrupacionId, FieldName.Año,
                                                  FieldName.Cancelado, FieldName.CanceladoContabilizado))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_B, FieldName.ClaveNomina, FieldName.FechaFacturacion,
                                                  FieldName.FechaGeneracionPoliza, FieldName.FechaPago))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_C, FieldName.FechaTimbrado, FieldName.Folio,
                                                  FieldName.IdPDF, FieldName.Informacion, FieldName.IsValid))
                        ' The _C template is used for three consecutive lines, each filling five
                        ' field names in the order given.
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_C, FieldName.Iva, FieldName.Mes,
                                                  FieldName.Moneda, FieldName.Origen, FieldName.PeriodicidadPago))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_C, FieldName.PolizaGenerada, FieldName.RazonSocialEmisor,
                                                  FieldName.RazonSocialReceptor, FieldName.RFCEmisor, FieldName.RFCReceptor))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_D, FieldName.Serie, FieldName.Subtotal, FieldName.TipoComprobante,
                                                  FieldName.TipoDeCambio, FieldName.TipoNomina))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_E, FieldName.Total, FieldName.uuid))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_F, FieldName.AcuseCancelado))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_F, FieldName.Descuento))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_FF, FieldName.ISHPorcentaje, FieldName.ISHImporte))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_F, FieldName.VersionCFDI))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_F, FieldName.FormaDePago))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_FM, FieldName.MetodoDePago))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_L, FieldName.MontoPago))

                        ' The calculated-field templates appear only in the header block. The
                        ' detail block has no equivalent lines.
                        .AppendLine(String.Format(Res.gMaestraMainCamposCalculadosEncValidas))
                        .AppendLine(String.Format(Res.gMaestraMainCamposCalculadosEncValidas_2))

                        ' The XML column is added only on request, which keeps the result smaller
                        ' when the caller does not need the document content.
                        If (IncludeXML) Then
                            .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidasXML, FieldName.XML))
                        End If


                        ' Only the first join template receives the header table name. The next
                        ' two are appended as they come from the resources.
                        .AppendLine(String.Format(Res.gMaestraMainCFDINominaValidas, Me.headerTableName))
                        .AppendLine(String.Format(Res.gMaestraMainCFDIDocRelacionadoValidas))
                        .AppendLine(String.Format(Res.gMaestraMainCFDITimbreFiscalValidasEnc))


                        ' Thirteen arguments fill the union template. Their positions must match
                        ' the placeholders in Res.gMaestraMainUnionTablasValidas, and the same
                        ' list is passed to the detail union at the end of this block.
                        .AppendLine(String.Format(Res.gMaestraMainUnionTablasValidas, Me.headerTableName, Mes, Anio, FieldName.Mes, FieldName.Año, FieldName.Origen, Origen, sqlIngresosCondiciones, FieldName.TipoComprobante, TipoComprobante, strCondicionDia, FieldName.ID, strCondicionRFC))

                        ' #### FIN ENCABEZADOS
                        ' #### DETALLE
                        ' Para la tabla A
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_A, FieldName.ID, FieldName.AgrupacionId, FieldName.Año,
                                                  FieldName.Cancelado, FieldName.CanceladoContabilizado))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_B, FieldName.ClaveNomina, FieldName.FechaFacturacion,
                                                  FieldName.FechaGeneracionPoliza, FieldName.FechaPago))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_C, FieldName.FechaTimbrado, FieldName.Folio,
                                                  FieldName.IdPDF, FieldName.Informacion, FieldName.IsValid))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_C, FieldName.Iva, FieldName.Mes,
                                                  FieldName.Moneda, FieldName.Origen, FieldName.PeriodicidadPago))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_C, FieldName.PolizaGenerada, FieldName.RazonSocialEmisor,
                                                  FieldName.RazonSocialReceptor, FieldName.RFCEmisor, FieldName.RFCReceptor))
                        ' The detail block swaps in the Detalle variant for the Serie, Subtotal,
                        ' TipoComprobante, TipoDeCambio and TipoNomina line. Its other column
                        ' lines match the header block.
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidasDetalle, FieldName.Serie, FieldName.Subtotal, FieldName.TipoComprobante,
                                                  FieldName.TipoDeCambio, FieldName.TipoNomina))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_E, FieldName.Total, FieldName.uuid))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_F, FieldName.AcuseCancelado))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_F, FieldName.Descuento))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_FF, FieldName.ISHPorcentaje, FieldName.ISHImporte))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_F, FieldName.VersionCFDI))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_F, FieldName.FormaDePago))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidas_FM, FieldName.MetodoDePago))
                        ' In the detail block MontoPago goes through the XML column template,
                        ' while the header block uses the _L template for the same field.
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidasXML, FieldName.MontoPago))
                        If (IncludeXML) Then
                            .AppendLine(String.Format(Res.gMaestraMainColumnsEncValidasXML, FieldName.XML))
                        End If
                        .AppendLine(String.Format(Res.gMaestraMainUnionTablasValidasDetalle, Me.headerTableName, Mes, Anio, FieldName.Mes, FieldName.Año, FieldName.Origen, Origen, sqlIngresosCondiciones, FieldName.TipoComprobante, TipoComprobante, strCondicionDia, FieldName.ID, strCondicionRFC))

                    End With

                    ' The whole script runs in one call with 900 as the extra ExecuteDatatable
                    ' argument, which GetFacturasAndImpuestosbyMesAño also passes.
                    Dim dts As DataTable = SQL.ExecuteDatatable(qList.ToString(), Me.ConnectionString, 900)

                    ' An empty result returns Nothing rather than an empty table, so callers must
                    ' test for Nothing before reading rows.
                    If (Not dts Is Nothing AndAlso dts.Rows.Count > 0) Then
                        Return dts
                    End If

                    Return Nothing

                End If
            Catch ex As Exception
                ' Only the message is carried into the new exception. The original exception type
                ' and stack trace are not kept.
                Throw New Exception(ex.Message)
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Obtiene los datos de Book Foundation para llenar los facturados mensuales cancelados por fiscal
        ''' </summary>
        ''' <param name="Mes">Mes</param>
        ''' <param name="Anio">Año</param>
        ''' <returns>Lista de objetos</returns>
        Public Function GetCancelledEntityObjectsbyMesAño(ByVal Mes As String, ByVal Anio As Integer, IncludeXML As Boolean, ByVal FieldName As CLS_gMaestraInfo.FieldNames, Optional Origen As String = "'Clientes','Proveedores','Recibos de Nómina'") As List(Of EntityObjects.CLS_gMaestraInfo)
            ' Lists cancelled comprobantes for a month and year. It shares the Serie and Sucursal
            ' condition building with the day-by-day export and maps each result row to a
            ' CLS_gMaestraInfo through GetEntityObjects.
            Try

                Dim sf As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.connectionStringValue}
                Me.headerTableName = sf.GetHeaderTableName(Me.BookName)
                If Not String.IsNullOrEmpty(Me.headerTableName) Then

                    ' These start from the same fixed clauses and the same CONFIGS keys as the
                    ' day-by-day export, so both methods apply the same Serie and Sucursal rules.
                    Dim strCondicionSerie As String = String.Format("AND {0}.Folio = '' ", FieldName.Origen)

                    Dim strCondicionSucursalCliente As String = String.Format("AND {0}.Sucursal = '' ", FieldName.Origen)


                    If CInt(SQL.ExecuteScalar(String.Format("SELECT COUNT(*) FROM CONFIGS WITH(NOLOCK) WHERE Active = 1 AND SystemKey = 'GuardataUseSerie' AND Value = 1", LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Iniciales), LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)) > 0 Then
                        strCondicionSerie += String.Format("AND {0}.Serie = '{1}' ", FieldName.Serie, LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Iniciales)
                    End If

                    If String.Compare(FieldName.Folio, Res.gMaestraUseFolio, True) <> 0 Then
                        If CInt(SQL.ExecuteScalar(String.Format("SELECT COUNT(*) FROM CONFIGS WITH(NOLOCK) WHERE Active = 1 AND SystemKey = 'GuardataUseSucursal' AND Value = 1", LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Iniciales), LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)) > 0 Then
                            strCondicionSucursalCliente += String.Format("AND {0}.Sucursal = '{1}' ", FieldName.Sucursal, LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Iniciales)
                        End If
                    End If

                    Dim sqlIngresosCondiciones As String = String.Format(Res.gMaestraImpuestosIngresosCondiciones, strCondicionSucursalCliente, strCondicionSerie)

                    Dim qList As New System.Text.StringBuilder()

                    With qList
                        ' #### ENCABEZADOS

                        ' Para la tabla A
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncCanceladas_A, FieldName.ID, FieldName.AgrupacionId, FieldName.Año,
                                                  FieldName.Cancelado, FieldName.CanceladoContabilizado))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncCanceladas_B, FieldName.ClaveNomina, FieldName.FechaFacturacion,
                                                  FieldName.FechaGeneracionPoliza, FieldName.FechaPago))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncCanceladas_C, FieldName.FechaTimbrado, FieldName.Folio,
                                                  FieldName.IdPDF, FieldName.Informacion, FieldName.IsValid))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncCanceladas_C, FieldName.Iva, FieldName.Mes,
                                                  FieldName.Moneda, FieldName.Origen, FieldName.PeriodicidadPago))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncCanceladas_C, FieldName.PolizaGenerada, FieldName.RazonSocialEmisor,
                                                  FieldName.RazonSocialReceptor, FieldName.RFCEmisor, FieldName.RFCReceptor))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncCanceladas_C, FieldName.Serie, FieldName.Subtotal, FieldName.TipoComprobante,
                                                  FieldName.TipoDeCambio, FieldName.TipoNomina))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncCanceladas_E, FieldName.Total, FieldName.uuid))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncCanceladas_F, FieldName.AcuseCancelado))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncCanceladas_F, FieldName.Descuento))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncCanceladas_FF, FieldName.ISHPorcentaje, FieldName.ISHImporte))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncCanceladas_F, FieldName.VersionCFDI))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncCanceladas_F, FieldName.FormaDePago))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncCanceladas_FM, FieldName.MetodoDePago))
                        ' Unlike the valid-document export, this column list also includes
                        ' FechaCambioEstatus and FechaCancelacion.
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncCanceladas_L, FieldName.MontoPago))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncCanceladas_L, FieldName.FechaCambioEstatus))
                        .AppendLine(String.Format(Res.gMaestraMainColumnsEncCanceladas_L, FieldName.FechaCancelacion))

                        If (IncludeXML) Then
                            .AppendLine(String.Format(Res.gMaestraMainColumnsEncCanceladas_L, FieldName.XML))
                        End If

                        ' The extra joins are added only when FieldName.Folio equals
                        ' Res.gMaestraUseFolio, which is the opposite of the case that allows the
                        ' Sucursal lookup above.
                        If FieldName.Folio = Res.gMaestraUseFolio Then
                            .AppendLine(Res.gMaestraMainJoinsEnc)
                        End If
                        ' This union template receives FechaCancelacion and FechaCambioEstatus
                        ' where the valid-document union takes the Mes and Año fields, and it also
                        ' receives the Cancelado field. Origen is inserted as given, so it must
                        ' already be a quoted, comma-separated list like the default.
                        .AppendLine(String.Format(Res.gMaestraMainUnionTablasCanceladas, Me.headerTableName, Mes, Anio, FieldName.FechaCancelacion, FieldName.FechaCambioEstatus, FieldName.Origen, Origen, sqlIngresosCondiciones, FieldName.Cancelado))

                    End With


                    ' This call passes no extra argument after the connection string, unlike the
                    ' day-by-day export.
                    Dim dts As DataTable = SQL.ExecuteDatatable(qList.ToString(), Me.ConnectionString)

                    If (Not dts Is Nothing) Then

                        If (dts.Rows.Count > 0) Then

                            Dim maestraInfoList As New List(Of EntityObjects.CLS_gMaestraInfo)

                            ' Each row is converted with the same FieldName mapping that built the
                            ' columns, so any column added above must also be readable by
                            ' GetEntityObjects.
                            For Each dr As DataRow In dts.Rows
                                maestraInfoList.Add(GetEntityObjects(dr, FieldName))
                            Next

                            Return maestraInfoList

                        End If
                    End If
                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

            ' An empty list comes back when the header table is missing or the query returns no
            ' rows, so callers never receive Nothing here.
            Return New List(Of EntityObjects.CLS_gMaestraInfo)()
        End Function

        ''' <summary>
        ''' Runs the stored tax query after replacing the month, year and origin tokens. Unlike
        ''' GetImpuestosbyMesAño3_3, no table-name tokens are replaced, so the resource text must
        ''' name its tables directly.
        ''' </summary>
        Public Function GetImpuestosbyMesAño(ByVal Mes As String, ByVal Anio As Integer, Optional Origen As String = "'Clientes','Proveedores','Recibos de Nómina'") As DataTable
            Try

                Dim sf As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.connectionStringValue}
                Me.headerTableName = sf.GetHeaderTableName(Me.BookName)
                If Not String.IsNullOrEmpty(Me.headerTableName) Then

                    Dim qListImpuestos As StringBuilder = Res.gMaestraDAL_GetImpuestosbyMesAño
                    ' Replace substitutes every occurrence of each token. Anio is converted to
                    ' text for the year token, and Origen is inserted as raw SQL; for example,
                    ' "'Clientes'" limits the query to that single origin.
                    Dim dtImpuestos As DataTable = SQL.ExecuteDatatable(qListImpuestos.ToString().Replace(Res.gMaestraCondicionesMes, Mes).Replace(Res.gMaestraCondicionesAnio, Anio).Replace(Res.gMaestraCondicionesOrigen, Origen).ToString, Me.ConnectionString)

                    If Not dtImpuestos Is Nothing Then

                        If (dtImpuestos.Rows.Count > 0) Then
                            Return dtImpuestos
                        End If
                    End If
                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

            ' Nothing is returned both for an empty result and for a book without a header table.
            Return Nothing
        End Function

        Public Function GetImpuestosbyMesAño3_3(ByVal Mes As String, ByVal Anio As Integer, Optional Origen As String = "'Clientes','Proveedores','Recibos de Nómina'") As DataTable
            Try

                Dim sf As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.connectionStringValue}
                Me.headerTableName = sf.GetHeaderTableName(Me.BookName)
                ' The IVA and IEPS header tables are resolved separately because the 3_3 template
                ' carries its own tokens for them.
                Dim headerTableNameIva As String = sf.GetHeaderTableName(GuardataBooks.Iva.ToString())
                Dim headerTableNameIeps As String = sf.GetHeaderTableName(GuardataBooks.Ieps.ToString())
                If Not String.IsNullOrEmpty(Me.headerTableName) Then

                    Dim qListImpuestos As StringBuilder = Res.gMaestraDAL_GetImpuestosbyMesAño_3_3
                    ' Besides month, year and origin, this query replaces the header, IVA and IEPS
                    ' table-name tokens. If a table name resolves empty, the matching token is
                    ' replaced by that empty value.
                    Dim dtImpuestos As DataTable = SQL.ExecuteDatatable(qListImpuestos.ToString().Replace(Res.gMaestraCondicionesMes, Mes).Replace(Res.gMaestraCondicionesAnio, Anio).Replace(Res.gMaestraCondicionesOrigen, Origen).Replace(Res.gMaestraHeaderTableName, Me.headerTableName).Replace(Res.gMaestraIvaHeaderTableName, headerTableNameIva).Replace(Res.gMaestraIepsHeaderTableName, headerTableNameIeps).ToString, Me.ConnectionString)

                    If Not dtImpuestos Is Nothing Then

                        If (dtImpuestos.Rows.Count > 0) Then
                            Return dtImpuestos
                        End If
                    End If
                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Same month, year and origin token replacement as GetImpuestosbyMesAño, applied to the
        ''' combined invoices-and-taxes template.
        ''' </summary>
        Public Function GetFacturasAndImpuestosbyMesAño(ByVal Mes As String, ByVal Anio As Integer, Optional Origen As String = "'Clientes','Proveedores','Recibos de Nómina'") As DataTable
            Try

                Dim sf As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.connectionStringValue}
                Me.headerTableName = sf.GetHeaderTableName(Me.BookName)
                If Not String.IsNullOrEmpty(Me.headerTableName) Then

                    Dim qListImpuestos As StringBuilder = Res.gMaestraDAL_getFacturasAndImpuestosbyMesAño
                    ' The 900 argument is passed here but not in the 3_3 variant below.
                    Dim dtImpuestos As DataTable = SQL.ExecuteDatatable(qListImpuestos.ToString().Replace(Res.gMaestraCondicionesMes, Mes).Replace(Res.gMaestraCondicionesAnio, Anio).Replace(Res.gMaestraCondicionesOrigen, Origen).ToString, Me.ConnectionString, 900)

                    If Not dtImpuestos Is Nothing Then

                        If (dtImpuestos.Rows.Count > 0) Then
                            Return dtImpuestos
                        End If

                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Combines the combined invoices-and-taxes template with the same six token replacements
        ''' as GetImpuestosbyMesAño3_3.
        ''' </summary>
        Public Function GetFacturasAndImpuestosbyMesAño3_3(ByVal Mes As String, ByVal Anio As Integer, Optional Origen As String = "'Clientes','Proveedores','Recibos de Nómina'") As DataTable
            Try

                Dim sf As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.connectionStringValue}
                Me.headerTableName = sf.GetHeaderTableName(Me.BookName)
                Dim headerTableNameIva As String = sf.GetHeaderTableName(GuardataBooks.Iva.ToString())
                Dim headerTableNameIeps As String = sf.GetHeaderTableName(GuardataBooks.Ieps.ToString())
                If Not String.IsNullOrEmpty(Me.headerTableName) Then

                    Dim qListImpuestos As StringBuilder = Res.gMaestraDAL_getFacturasAndImpuestosbyMesAño_3_3
                    Dim dtImpuestos As DataTable = SQL.ExecuteDatatable(qListImpuestos.ToString().Replace(Res.gMaestraCondicionesMes, Mes).Replace(Res.gMaestraCondicionesAnio, Anio).Replace(Res.gMaestraCondicionesOrigen, Origen).Replace(Res.gMaestraHeaderTableName, Me.headerTableName).Replace(Res.gMaestraIvaHeaderTableName, headerTableNameIva).Replace(Res.gMaestraIepsHeaderTableName, headerTableNameIeps).ToString, Me.ConnectionString)

                    If Not dtImpuestos Is Nothing Then

                        If (dtImpuestos.Rows.Count > 0) Then
                            Return dtImpuestos
                        End If

                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the summed tax figures from a separate template. The tokens are replaced the
        ''' same way as in GetImpuestosbyMesAño.
        ''' </summary>
        Public Function GetImpuestosbyMesAñoSum(ByVal Mes As String, ByVal Anio As Integer, Optional Origen As String = "'Clientes','Proveedores','Recibos de Nómina'") As DataTable
            Try

                Dim sf As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.connectionStringValue}
                Me.headerTableName = sf.GetHeaderTableName(Me.BookName)
                If Not String.IsNullOrEmpty(Me.headerTableName) Then

                    Dim qListImpuestosSum As StringBuilder = Res.GMaestraDAL_GetImpuestosbyMesAñoSum
                    Dim dtImpuestosSum As DataTable = SQL.ExecuteDatatable(qListImpuestosSum.ToString().Replace(Res.gMaestraCondicionesMes, Mes).Replace(Res.gMaestraCondicionesAnio, Anio).Replace(Res.gMaestraCondicionesOrigen, Origen).ToString, Me.ConnectionString)

                    If Not dtImpuestosSum Is Nothing Then

                        If (dtImpuestosSum.Rows.Count > 0) Then
                            Return dtImpuestosSum
                        End If

                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

            ' As with the other tax queries, Nothing signals either no rows or no header table for
            ' the book.
            Return Nothing
        End Function

    End Class
End Namespace

Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlClient
Imports System.Text
Imports LORVAVEX.PROCNASA
Imports eBOOK = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports EntityObjects = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace DataLayer
Partial Public Class CLS_gMaestraDAL


    ''' <summary>
    ''' Holds the header table name resolved for Me.BookName. Every method below overwrites it on
    ''' each call before using it, so its value between calls is just whatever the last call
    ''' resolved. It is shared instance state, so two concurrent calls on one instance can overwrite
    ''' each other's value.
    ''' </summary>
    Dim strLbBook As String
    ''' <summary>
    ''' Used only to point the eBOOK.CLS_MAESTRA lookup at a database. The queries themselves run on
    ''' Me.ConnectionString or on a supplied connection, so the two connections can differ.
    ''' </summary>
    Dim strConnectionString As String
    Dim blnIsLike As Boolean
    Dim intAnio As Integer
    Dim intMes As Integer

    ''' <summary>
    ''' Builds the tax-summary SQL by plain text replacement on a template. Mes, Anio and Origen are
    ''' spliced in verbatim, so Origen must already be a comma-separated list of quoted literals
    ''' like the default. Returns Nothing when the book's header table cannot be resolved or the
    ''' query yields no rows.
    ''' </summary>
    Public Function GetImpuestosbyMesAñoSum3_3(ByVal Mes As String, ByVal Anio As Integer, Optional ByVal Origen As String = "'Clientes','Proveedores','Recibos de Nómina'") As DataTable
        Try
            Dim xBook As New eBOOK.CLS_MAESTRA
            ' The lookup object needs this connection before GetHeaderTableName is called,
            ' otherwise the name lookups below have nothing to query.
            xBook.ConnectionString = strConnectionString
            strLbBook = xBook.GetHeaderTableName(Me.BookName)
            ' The key passed to GetHeaderTableName is the same text later replaced in the
            ' template. The placeholder in the SQL is therefore swapped for the real table name
            ' that this key resolves to.
            Dim sTBFacturas As String = xBook.GetHeaderTableName(StringTable.GetText(538296291))
            Dim sTBFacturasRel As String = xBook.GetHeaderTableName(StringTable.GetText(538296304))
            ' Only the book table name gates the query. An empty name for either of the other two
            ' tables is still substituted into the SQL.
            If Not String.IsNullOrEmpty(strLbBook) Then
                ' Anio is an Integer, so Replace receives it through implicit conversion to its
                ' decimal text. For example, 2023 becomes "2023".
                Dim dtFactImpuestos As DataTable = SqlHelper.ExecuteDatatable(QueryTemplates.GetImpuestosSum33Query().ToString().Replace(StringTable.GetText(538417566), Mes).Replace(StringTable.GetText(538417551), Anio).Replace(StringTable.GetText(538417570), Origen).Replace(StringTable.GetText(538271050), strLbBook).Replace(StringTable.GetText(538296291), sTBFacturas).Replace(StringTable.GetText(538296304), sTBFacturasRel).ToString(), Me.ConnectionString)

                ' An empty result is turned into Nothing, so callers must test for Nothing rather
                ' than for a zero row count.
                Return If(dtFactImpuestos IsNot Nothing AndAlso dtFactImpuestos.Rows.Count > 0, dtFactImpuestos, Nothing)
            End If

            Return Nothing

        Catch ex As Exception
            ' Callers receive a plain Exception that carries only the message. The original
            ' exception type, inner exception and stack trace are not kept.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same month/year/origin substitution as the 3_3 variants, but the template here has no
    ''' table-name placeholders. This is the only method in this file that passes 900 to
    ''' ExecuteDatatable. When the book table name is empty, execution reaches End Function without
    ''' a Return, which in Visual Basic yields Nothing.
    ''' </summary>
    Public Function GetFacturasAndImpuestosbyMesAñoSum(ByVal Mes As String, ByVal Anio As Integer, Optional ByVal Origen As String = "'Clientes','Proveedores','Recibos de Nómina'") As DataTable
        Try
            Dim xBook As New eBOOK.CLS_MAESTRA
            xBook.ConnectionString = strConnectionString
            ' Here the resolved name serves only as a gate: it is never placed into the query
            ' text.
            strLbBook = xBook.GetHeaderTableName(Me.BookName)
            If Not String.IsNullOrEmpty(strLbBook) Then
                Dim dtFactImpuestos As DataTable = SqlHelper.ExecuteDatatable(QueryTemplates.GetFacturasImpuestosSumQuery().ToString().Replace(StringTable.GetText(538417566), Mes).Replace(StringTable.GetText(538417551), Anio).Replace(StringTable.GetText(538417570), Origen).ToString(), Me.ConnectionString, 900)

                Return If(dtFactImpuestos IsNot Nothing AndAlso dtFactImpuestos.Rows.Count > 0, dtFactImpuestos, Nothing)
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors GetImpuestosbyMesAñoSum3_3 step for step, including the three table lookups and the
    ''' Nothing-on-empty result, but uses the combined invoices-and-taxes template.
    ''' </summary>
    Public Function GetFacturasAndImpuestosbyMesAñoSum3_3(ByVal Mes As String, ByVal Anio As Integer, Optional ByVal Origen As String = "'Clientes','Proveedores','Recibos de Nómina'") As DataTable
        Try
            Dim xBook As New eBOOK.CLS_MAESTRA
            xBook.ConnectionString = strConnectionString
            strLbBook = xBook.GetHeaderTableName(Me.BookName)
            Dim sTBFacturas As String = xBook.GetHeaderTableName(StringTable.GetText(538296291))
            Dim sTBFacturasRel As String = xBook.GetHeaderTableName(StringTable.GetText(538296304))
            If Not String.IsNullOrEmpty(strLbBook) Then
                Dim dtFactImpuestos As DataTable = SqlHelper.ExecuteDatatable(QueryTemplates.GetFacturasImpuestosSum33Query().ToString().Replace(StringTable.GetText(538417566), Mes).Replace(StringTable.GetText(538417551), Anio).Replace(StringTable.GetText(538417570), Origen).Replace(StringTable.GetText(538271050), strLbBook).Replace(StringTable.GetText(538296291), sTBFacturas).Replace(StringTable.GetText(538296304), sTBFacturasRel).ToString(), Me.ConnectionString)

                Return If(dtFactImpuestos IsNot Nothing AndAlso dtFactImpuestos.Rows.Count > 0, dtFactImpuestos, Nothing)
            End If

            Return Nothing

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Assembles a SELECT from format templates filled with the column names in Me.FieldName, one
    ''' fragment per AppendLine, and runs it on Me.ConnectionString. The XML column is requested
    ''' only when IncludeXML is True. The final fragment receives the table name, the month and year
    ''' values, and the month and year column names, so new column fragments belong before it.
    ''' </summary>
    Public Function GetDTbyMesAño(ByVal Mes As String, ByVal Anio As Integer, IncludeXML As Boolean) As DataTable
        Try
            Dim xBook As New eBOOK.CLS_MAESTRA
            xBook.ConnectionString = strConnectionString
            strLbBook = xBook.GetHeaderTableName(Me.BookName)
            If Not String.IsNullOrEmpty(strLbBook) Then
                Dim sSqlLstFct As New StringBuilder

                With sSqlLstFct
                    ' Several fragments reuse one template with a fixed number of slots. When a
                    ' field is added to or removed from such a line, its argument count must still
                    ' match that template.
                    .AppendLine(String.Format(StringTable.GetText(538440458), Me.FieldName.ID, Me.FieldName.AgrupacionId, Me.FieldName.Año, Me.FieldName.Cancelado, Me.FieldName.CanceladoContabilizado))
                    .AppendLine(String.Format(StringTable.GetText(538440480), Me.FieldName.ClaveNomina, Me.FieldName.FechaFacturacion, Me.FieldName.FechaGeneracionPoliza, Me.FieldName.FechaPago))
                    .AppendLine(String.Format(StringTable.GetText(538440522), Me.FieldName.FechaTimbrado, Me.FieldName.Folio, Me.FieldName.IdPDF, Me.FieldName.Informacion, Me.FieldName.IsValid))
                    .AppendLine(String.Format(StringTable.GetText(538440522), Me.FieldName.Iva, Me.FieldName.Mes, Me.FieldName.Moneda, Me.FieldName.Origen, Me.FieldName.PeriodicidadPago))
                    .AppendLine(String.Format(StringTable.GetText(538440522), Me.FieldName.PolizaGenerada, Me.FieldName.RazonSocialEmisor, Me.FieldName.RazonSocialReceptor, Me.FieldName.RFCEmisor, Me.FieldName.RFCReceptor))
                    .AppendLine(String.Format(StringTable.GetText(538440522), Me.FieldName.Serie, Me.FieldName.Subtotal, Me.FieldName.TipoComprobante, Me.FieldName.TipoDeCambio, Me.FieldName.TipoNomina))
                    .AppendLine(String.Format(StringTable.GetText(538440555), Me.FieldName.Total, Me.FieldName.uuid))
                    .AppendLine(String.Format(StringTable.GetText(538440603), Me.FieldName.AcuseCancelado))
                    .AppendLine(String.Format(StringTable.GetText(538440603), Me.FieldName.ISHPorcentaje))
                    .AppendLine(String.Format(StringTable.GetText(538440603), Me.FieldName.ISHImporte))
                    .AppendLine(String.Format(StringTable.GetText(538440603), Me.FieldName.VersionCFDI))
                    .AppendLine(String.Format(StringTable.GetText(538440603), Me.FieldName.FormaDePago))
                    .AppendLine(String.Format(StringTable.GetText(538301822), Me.FieldName.MetodoDePago))
                    ' Because the XML column can be large, it is appended only on request. It is
                    ' the last column fragment before the table and filter fragment.
                    If IncludeXML Then
                        .AppendLine(String.Format(StringTable.GetText(538225136), Me.FieldName.XML))
                    End If
                    ' Mes and Anio are formatted straight into the SQL text, not sent as
                    ' parameters.
                    .AppendLine(String.Format(StringTable.GetText(538417620), strLbBook, Mes, Anio, Me.FieldName.Mes, Me.FieldName.Año))
                End With

                Dim dtB As DataTable = SqlHelper.ExecuteDatatable(sSqlLstFct.ToString(), Me.ConnectionString)

                Return If(dtB IsNot Nothing AndAlso dtB.Rows.Count > 0, dtB, Nothing)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This overload takes the column names as a parameter, which shadows Me.FieldName, and adds
    ''' per-user restrictions on serie and folio. Two scalar queries on the system connection, keyed
    ''' by the current user's initials, decide which restrictions apply. Unlike the first overload,
    ''' it returns the DataTable even when it has no rows.
    ''' </summary>
    Public Function GetDTbyMesAño(ByVal Mes As String, ByVal Anio As Integer, ByVal IncludeCancelled As Boolean, ByVal FieldName As EntityObjects.CLS_gMaestraInfo.FieldNames, Optional ByVal Origen As String = "'Clientes','Proveedores','Recibos de Nómina'") As DataTable
        Try
            Dim xBook As New eBOOK.CLS_MAESTRA

            xBook.ConnectionString = strConnectionString
            strLbBook = xBook.GetHeaderTableName(Me.BookName)
            If Not String.IsNullOrEmpty(strLbBook) Then
                ' The base serie and folio fragments both start from the Origen column; the
                ' user-specific conditions below are appended to them.
                Dim strSerieBook As String = String.Format(StringTable.GetText(538440702), FieldName.Origen)
                Dim strFolioBook As String = String.Format(StringTable.GetText(538440196), FieldName.Origen)

                ' A count above zero from the system database adds a condition that ties the Serie
                ' column to the user's initials. For example, a count of 0 leaves strSerieBook as
                ' the base fragment.
                If CInt(SqlHelper.ExecuteScalar(String.Format(StringTable.GetText(538440230), PROCNASA.[GLOBAL].gUsuario.Iniciales), PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)) > 0 Then
                    strSerieBook = strSerieBook & String.Format(StringTable.GetText(538439939), FieldName.Serie, PROCNASA.[GLOBAL].gUsuario.Iniciales)
                End If
                ' String.Compare with ignoreCase True makes this a case-insensitive match on the
                ' folio column's name. When it matches, the branch-restriction query is not run at
                ' all, because AndAlso short-circuits.
                If String.Compare(FieldName.Folio, StringTable.GetText(538441054), True) <> 0 AndAlso CInt(SqlHelper.ExecuteScalar(String.Format(StringTable.GetText(538440116), PROCNASA.[GLOBAL].gUsuario.Iniciales), PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)) > 0 Then
                    strFolioBook = strFolioBook & String.Format(StringTable.GetText(538439831), FieldName.Sucursal, PROCNASA.[GLOBAL].gUsuario.Iniciales)
                End If

                ' The folio and serie fragments are merged here, and the result is later embedded
                ' together with the Origen list in one filter fragment.
                Dim sSqlLstFct As String = String.Format(StringTable.GetText(538441514), strFolioBook, strSerieBook)
                Dim strTextColumns As New StringBuilder

                With strTextColumns
                    .AppendLine(String.Format(StringTable.GetText(538417165), FieldName.ID, FieldName.AgrupacionId, FieldName.Año, FieldName.Cancelado))
                    .AppendLine(String.Format(StringTable.GetText(538417343), FieldName.ClaveNomina, FieldName.FechaFacturacion, FieldName.FechaPago))
                    .AppendLine(String.Format(StringTable.GetText(538418957), FieldName.FechaTimbrado, FieldName.Folio, FieldName.IdPDF, FieldName.IsValid))
                    .AppendLine(String.Format(StringTable.GetText(538419098), FieldName.Iva, FieldName.Mes, FieldName.Moneda, FieldName.Origen, FieldName.PeriodicidadPago))
                    .AppendLine(String.Format(StringTable.GetText(538418700), FieldName.RazonSocialEmisor, FieldName.RazonSocialReceptor, FieldName.RFCEmisor, FieldName.RFCReceptor))
                    .AppendLine(String.Format(StringTable.GetText(538418867), FieldName.Serie, FieldName.Subtotal, FieldName.TipoDeCambio, FieldName.TipoNomina))
                    .AppendLine(String.Format(StringTable.GetText(538418526), FieldName.Origen, FieldName.TipoComprobante))
                    .AppendLine(String.Format(StringTable.GetText(538418686), FieldName.Total, FieldName.uuid))
                    .AppendLine(String.Format(StringTable.GetText(538418216), FieldName.Descuento))
                    .AppendLine(String.Format(StringTable.GetText(538418247), FieldName.ISHPorcentaje))
                    .AppendLine(String.Format(StringTable.GetText(538418327), FieldName.ISHImporte))
                    .AppendLine(String.Format(StringTable.GetText(538418338), FieldName.VersionCFDI))
                    .AppendLine(String.Format(StringTable.GetText(538418431), FieldName.FormaDePago))
                    .AppendLine(String.Format(StringTable.GetText(538415884), FieldName.MetodoDePago))
                    .AppendLine(String.Format(StringTable.GetText(538416047), strLbBook, Mes, Anio, FieldName.Mes, FieldName.Año))
                    .AppendLine(String.Format(StringTable.GetText(538415620), FieldName.Origen, Origen, sSqlLstFct))
                    .AppendLine(String.Format(StringTable.GetText(538415650), FieldName.TipoComprobante))
                    .AppendLine(String.Format(StringTable.GetText(538415732), FieldName.uuid))
                    ' The empty Then branch means a cancelled-rows filter is added only when
                    ' IncludeCancelled is False.
                    If IncludeCancelled Then
                    Else
                        .AppendLine(String.Format(StringTable.GetText(538415753), FieldName.Cancelado))
                    End If
                End With

                ' Passes 1800 where the first overload passes no extra value.
                Dim dtB As DataTable = SqlHelper.ExecuteDatatable(strTextColumns.ToString(), Me.ConnectionString, 1800)

                Return dtB
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same filtered query as the preceding overload, with one extra argument-less
    ''' fragment, a different cancelled-rows template and a closing uuid fragment. It runs the query
    ''' on the caller's connection and returns True. The DataTable from ExecuteDatatable is
    ''' discarded, so only what the statement does on that connection matters to the caller. This
    ''' method neither opens, closes nor reassigns Connection.
    ''' </summary>
    Public Function GetDTbyMesAñoCalculado(ByVal Mes As String, ByVal Anio As Integer, ByVal IncludeCancelled As Boolean, ByVal Origen As String, ByVal FieldName As EntityObjects.CLS_gMaestraInfo.FieldNames, ByRef Connection As SqlClient.SqlConnection) As Boolean
        Try
            Dim xBook As New eBOOK.CLS_MAESTRA

            xBook.ConnectionString = strConnectionString
            strLbBook = xBook.GetHeaderTableName(Me.BookName)
            If Not String.IsNullOrEmpty(strLbBook) Then
                Dim strSerieBook As String = String.Format(StringTable.GetText(538440702), FieldName.Origen)
                Dim strFolioBook As String = String.Format(StringTable.GetText(538440196), FieldName.Origen)

                If CInt(SqlHelper.ExecuteScalar(String.Format(StringTable.GetText(538440230), PROCNASA.[GLOBAL].gUsuario.Iniciales), PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)) > 0 Then
                    strSerieBook = strSerieBook & String.Format(StringTable.GetText(538439939), FieldName.Serie, PROCNASA.[GLOBAL].gUsuario.Iniciales)
                End If
                If String.Compare(FieldName.Folio, StringTable.GetText(538441054), True) <> 0 AndAlso CInt(SqlHelper.ExecuteScalar(String.Format(StringTable.GetText(538440116), PROCNASA.[GLOBAL].gUsuario.Iniciales), PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)) > 0 Then
                    strFolioBook = strFolioBook & String.Format(StringTable.GetText(538439831), FieldName.Sucursal, PROCNASA.[GLOBAL].gUsuario.Iniciales)
                End If
                Dim sSqlLstFct As String = String.Format(StringTable.GetText(538441514), strFolioBook, strSerieBook)
                Dim strTextColumns As New StringBuilder

                With strTextColumns
                    .AppendLine(String.Format(StringTable.GetText(538417165), FieldName.ID, FieldName.AgrupacionId, FieldName.Año, FieldName.Cancelado))
                    .AppendLine(String.Format(StringTable.GetText(538417343), FieldName.ClaveNomina, FieldName.FechaFacturacion, FieldName.FechaPago))
                    .AppendLine(String.Format(StringTable.GetText(538418957), FieldName.FechaTimbrado, FieldName.Folio, FieldName.IdPDF, FieldName.IsValid))
                    .AppendLine(String.Format(StringTable.GetText(538419098), FieldName.Iva, FieldName.Mes, FieldName.Moneda, FieldName.Origen, FieldName.PeriodicidadPago))
                    .AppendLine(String.Format(StringTable.GetText(538418700), FieldName.RazonSocialEmisor, FieldName.RazonSocialReceptor, FieldName.RFCEmisor, FieldName.RFCReceptor))
                    .AppendLine(String.Format(StringTable.GetText(538418867), FieldName.Serie, FieldName.Subtotal, FieldName.TipoDeCambio, FieldName.TipoNomina))
                    .AppendLine(String.Format(StringTable.GetText(538418526), FieldName.Origen, FieldName.TipoComprobante))
                    .AppendLine(String.Format(StringTable.GetText(538418686), FieldName.Total, FieldName.uuid))
                    .AppendLine(String.Format(StringTable.GetText(538418216), FieldName.Descuento))
                    .AppendLine(String.Format(StringTable.GetText(538418247), FieldName.ISHPorcentaje))
                    .AppendLine(String.Format(StringTable.GetText(538418327), FieldName.ISHImporte))
                    .AppendLine(String.Format(StringTable.GetText(538418338), FieldName.VersionCFDI))
                    .AppendLine(String.Format(StringTable.GetText(538418431), FieldName.FormaDePago))
                    .AppendLine(String.Format(StringTable.GetText(538415884), FieldName.MetodoDePago))
                    ' String.Format is called without arguments, so the template is used as text
                    ' and must not contain numbered placeholders.
                    .AppendLine(String.Format(StringTable.GetText(538415788)))
                    .AppendLine(String.Format(StringTable.GetText(538416047), strLbBook, Mes, Anio, FieldName.Mes, FieldName.Año))
                    .AppendLine(String.Format(StringTable.GetText(538415620), FieldName.Origen, Origen, sSqlLstFct))
                    .AppendLine(String.Format(StringTable.GetText(538415650), FieldName.TipoComprobante))
                    .AppendLine(String.Format(StringTable.GetText(538415732), FieldName.uuid))
                    If IncludeCancelled Then
                    Else
                        ' This template differs from the one the other overload uses for the same
                        ' cancelled-rows case, so keep the two in step deliberately rather than
                        ' copying one over the other.
                        .AppendLine(String.Format(StringTable.GetText(538415831), FieldName.Cancelado))
                    End If
                    ' This fragment comes after the optional cancelled-rows filter, so it is
                    ' always the last part of the statement.
                    .AppendLine(String.Format(StringTable.GetText(538415853), FieldName.uuid))
                End With

                ' The call is qualified with its namespace and takes a SqlConnection instead of a
                ' connection string, so the caller controls which connection and session the
                ' statement runs in.
                PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(strTextColumns.ToString(), Connection, 1800)

                Return True
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

        ' Reached only when the book's header table name is empty. Failures do not reach this line
        ' because they are rethrown above.
        Return False
    End Function

End Class
End Namespace

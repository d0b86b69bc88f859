' Reads records from SQL Server either by UUID or by a stamping-date range, and returns them as
' CLS_gMaestraInfo objects, DataTables or single values. Each method first resolves a table name
' through CLS_MAESTRA or Functions and stores it in the shared hm field. It then builds a SQL
' string with String.Format, runs it through SqlHelper or a transaction wrapper, and usually hands
' the rows to GetEntityObjects for mapping. Because every call reassigns hm, its value is whatever
' the last lookup set. Most methods return Nothing when the table name is empty or no row comes
' back, and wrap failures in a new Exception built from the original message.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports System.Text
Namespace DataLayer
Partial Public Class CLS_gMaestraDAL

    ''' <summary>
    ''' Looks up the header table for BookName against the given connection string and returns the
    ''' first row whose UUID column matches, mapped by GetEntityObjects. It is Overridable, so a
    ''' derived class can replace it. Returns Nothing when the table name is empty or no row
    ''' matches.
    ''' </summary>
    Public Overridable Function GetEntityObjectsByUUID(UUID As String, conn As String) As CLS_gMaestraInfo
        Try
            Dim clsMaestra As New CLS_MAESTRA With {.ConnectionString = ho}
            ' The table name comes from Functions rather than CLS_MAESTRA, so it is resolved
            ' against the conn argument and not against ho.
            hm = Functions.GetHeaderTableName(BookName, conn)
            If Not String.IsNullOrEmpty(hm) Then
                ' Single quotes in the UUID are doubled so the value stays inside the quoted
                ' literal, for example ab'c becomes ab''c. A Nothing UUID becomes an empty string
                ' and matches only rows whose UUID column is empty.
                Dim query As String = String.Format("SELECT * FROM {0} WHERE {1}='{2}'", hm, My.Resources.field_uuid, If(UUID, String.Empty).Replace("'", "''"))
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(query, conn, 0)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Only the first row is used, even when several rows share the UUID.
                    Return Me.GetEntityObjects(dt.Rows(0))
                End If
            End If
            Return Nothing
        Catch ex As Exception
            ' The new Exception carries only the message, so callers lose the original exception
            ' type and stack trace and cannot catch specific exception types.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as above, but both the table-name resolution and the SELECT go through the
    ''' caller's transaction. There is no Try block, so errors reach the caller unchanged.
    ''' </summary>
    Public Function GetEntityObjectsByUUID(UUID As String, Transaction As CLS_SqlCommandWithTransaction) As CLS_gMaestraInfo
        Dim clsMaestra As New CLS_MAESTRA With {.ConnectionString = ho}
        hm = clsMaestra.GetHeaderTableName(BookName, Transaction)
        If Not String.IsNullOrEmpty(hm) Then
            Dim query As String = String.Format("SELECT * FROM {0} WHERE {1}='{2}'", hm, My.Resources.field_uuid, If(UUID, String.Empty).Replace("'", "''"))
            Dim dt As DataTable = Transaction.ExecuteDatable(query)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Return Me.GetEntityObjects(dt.Rows(0))
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Takes the UUID column name from FieldName.uuid instead of the resource. The table name is
    ''' resolved with ho, while the SELECT itself uses the object's ConnectionString.
    ''' </summary>
    Public Function GetEntityObjectsByUUID(UUID As String, FieldName As CLS_gMaestraInfo.FieldNames) As CLS_gMaestraInfo
        Dim clsMaestra As CLS_MAESTRA
        Dim dt As DataTable
        Try
            clsMaestra = New CLS_MAESTRA
            clsMaestra.ConnectionString = ho
            hm = clsMaestra.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(hm) Then
                Dim query As String = String.Format("SELECT * FROM {0} WHERE {1}='{2}'", hm, FieldName.uuid, If(UUID, String.Empty).Replace("'", "''"))
                dt = SqlHelper.ExecuteDatatable(query, ConnectionString, 0)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Return Me.GetEntityObjects(dt.Rows(0))
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fetches only five columns through the GetEstado_UUID format string and copies them into a
    ''' new CLS_gMaestraInfo instead of calling GetEntityObjects, so every other property keeps its
    ''' default.
    ''' </summary>
    Public Function GetEntityObjectsByUUID_Estatus(UUID As String, FieldName As CLS_gMaestraInfo.FieldNames, connectionstr As String) As CLS_gMaestraInfo
        Dim clsMaestra As CLS_MAESTRA
        Dim dt As DataTable
        Try
            clsMaestra = New CLS_MAESTRA
            clsMaestra.ConnectionString = connectionstr
            hm = clsMaestra.GetHeaderTableName(BookName)
            ' When the table name is empty, the If is skipped and the function reaches End
            ' Function without a Return, which yields Nothing.
            If Not String.IsNullOrEmpty(hm) Then
                Dim Resultado As CLS_gMaestraInfo
                ' The format string receives seven values in a fixed order: the table, then the
                ' UUID, Total, RFCEmisor, RFCReceptor and ID column names, then the escaped UUID
                ' at index 6. Editing the resource requires keeping these positions.
                Dim query As String = String.Format(My.Resources.GetEstado_UUID, hm, FieldName.uuid, FieldName.Total, FieldName.RFCEmisor, FieldName.RFCReceptor, FieldName.ID, If(UUID, String.Empty).Replace("'", "''"))

                dt = SqlHelper.ExecuteDatatable(query, connectionstr)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Resultado = New CLS_gMaestraInfo
                    ' Columns are read back by the same FieldName names that were placed in the
                    ' query, so renaming a column means changing it in both places.
                    Resultado.RFCReceptor = dt.Rows(0)(FieldName.RFCReceptor)
                    Resultado.RFCEmisor = dt.Rows(0)(FieldName.RFCEmisor)
                    Resultado.Total = dt.Rows(0)(FieldName.Total)
                    Resultado.uuid = dt.Rows(0)(FieldName.uuid)
                    Resultado.ID = dt.Rows(0)(FieldName.ID)
                    Return Resultado
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            ' Unlike the UUID lookups, this message gets a Spanish prefix in front of the original
            ' text.
            Throw New Exception($"Ha ocurrido un error al obtener el registroente. {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' Returns the ID column of the row with this UUID, converted to Integer on assignment, or 0
    ''' when the table name is empty.
    ''' </summary>
    Public Function GetComprobanteId(UUID As String) As Integer
        Dim clsMaestra As CLS_MAESTRA
        Dim id As Integer
        Try
            clsMaestra = New CLS_MAESTRA
            clsMaestra.ConnectionString = ho
            hm = clsMaestra.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(hm) Then
                Dim query As String = String.Format("SELECT " & My.Resources.field_ID & " from {0} WHERE {1}='{2}'", hm, My.Resources.field_uuid, If(UUID, String.Empty).Replace("'", "''"))
                id = SqlHelper.ExecuteScalar(query, ConnectionString, 0)
                Return id
            End If
            Return 0
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads the Cancelado column for the UUID and returns it as a Boolean. vigente stays False
    ''' when the table name is empty or the value is DBNull.
    ''' </summary>
    Public Function GetComprobanteStatus(UUID As String) As Boolean
        Dim clsMaestra As CLS_MAESTRA
        Dim vigente As Boolean
        Try
            clsMaestra = New CLS_MAESTRA
            clsMaestra.ConnectionString = ho
            hm = clsMaestra.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(hm) Then
                Dim query As String = String.Format("SELECT " & My.Resources.field_cancelado & " from {0} WHERE {1}='{2}'", hm, My.Resources.field_uuid, If(UUID, String.Empty).Replace("'", "''"))
                Dim result As Object = SqlHelper.ExecuteScalar(query, ConnectionString, 0)
                ' The IsDBNull check avoids converting DBNull to Boolean, which throws an
                ' InvalidCastException in Visual Basic.
                If Not IsDBNull(result) Then vigente = result
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return vigente
    End Function

    ''' <summary>
    ''' Aggregates IEPS and IVA per receiver, month, year and cancel flag for 'Factura' headers
    ''' stamped within the range. It joins a second header table on uuid and its detail lines on
    ''' IdHeader. The table is returned only when it has rows; otherwise execution reaches End
    ''' Function and the result is Nothing.
    ''' </summary>
    Public Function GetTaxes(FechaInicial As Date, FechaFinal As Date) As DataTable
        Dim clsMaestra As CLS_MAESTRA
        Dim searchDetailName As String
        Dim queryDetailName As String
        Try
            clsMaestra = New CLS_MAESTRA
            clsMaestra.ConnectionString = ho
            hm = clsMaestra.GetHeaderTableName(BookName)
            ' Both the search header table and its detail table are resolved from the same
            ' resource book name, so the joins pair each main header with that book's matching
            ' header and lines.
            searchDetailName = clsMaestra.GetHeaderTableName(My.Resources.field_cfdi_tipodocumento_facturaIVAIEPS)
            queryDetailName = clsMaestra.GetDetailTableName(My.Resources.field_cfdi_tipodocumento_facturaIVAIEPS)
            Dim query As New StringBuilder
            With query
                ' IEPS sums Cantidad times importe over the joined detail lines: lines of 2 x 10
                ' and 1 x 5 give 25. TOTAL adds the summed iva to that figure.
                .AppendLine(String.Format("SELECT SUM(D.Cantidad * D.importe) AS 'IEPS', SUM(H.iva) AS 'IVA', SUM(D.Cantidad * D.importe) + SUM(H.iva) AS 'TOTAL',"))
                .AppendLine(String.Format("CONVERT(VARCHAR(2),MONTH(H.FechaTimbrado))  AS 'MES', CONVERT(VARCHAR(4), DATEPART(YEAR,H.FechaTimbrado)) AS 'AÑO', H.RFCReceptor AS 'RFC_Receptor', H.RazonSocialReceptor AS 'RazonSocial_Receptor',"))
                ' A NULL Cancelado counts as '0', so only '1' yields estatus_cancelado 1. The same
                ' CASE is repeated in the GROUP BY because H.Cancelado is not grouped on its own,
                ' and SQL Server requires selected non-aggregate expressions to be grouped.
                .AppendLine(String.Format("CASE ISNULL(H.Cancelado, '0') WHEN '1' THEN 1 ELSE 0 END estatus_cancelado "))
                ' WITH(NOLOCK) reads without taking shared locks, so the totals can include rows
                ' from transactions that have not committed.
                .AppendLine(String.Format("FROM {0} H WITH(NOLOCK) ", hm))
                .AppendLine(String.Format("INNER JOIN {0} S WITH(NOLOCK) ON S.uuid = H.uuid ", searchDetailName))
                .AppendLine(String.Format("INNER JOIN {0} D WITH(NOLOCK) ON D.IdHeader = S.ID ", queryDetailName))
                ' Dates are sent as yyyyMMdd strings, which SQL Server interprets the same way
                ' under any language or date-format setting.
                .AppendLine(String.Format("WHERE CONVERT(DATE, H.FechaTimbrado) BETWEEN '{0}' AND '{1}' ", FechaInicial.ToString("yyyyMMdd"), FechaFinal.ToString("yyyyMMdd")))
                .AppendLine(String.Format("AND H.TipoComprobante='Factura' "))
                .AppendLine(String.Format("GROUP BY H.RFCReceptor, H.RazonSocialReceptor, "))
                .AppendLine(String.Format("MONTH(H.FechaTimbrado), DATEPART(YEAR,H.FechaTimbrado), "))
                .AppendLine(String.Format("CASE ISNULL(H.Cancelado, '0') WHEN '1' THEN 1 ELSE 0 END "))
            End With

            ' The final SQL text is written to a file in the current directory, named by the
            ' db_query resource, before it is executed.
            CLS_FileAccess.WriteTextFile(IO.Path.Combine(Environment.CurrentDirectory, My.Resources.db_query), query.ToString)
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(query.ToString, ConnectionString)
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    Return dt
                End If
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("Ha ocurrido un error al acceder a la base de datos.{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Resolves the header table from the field_i_identificador resource instead of BookName, then
    ''' fills the GetValidos_VARIOS_Fechas format with the table, the date column and both yyyyMMdd
    ''' bounds. Each row is mapped with the one-argument GetEntityObjects. An empty result returns
    ''' Nothing, not an empty list.
    ''' </summary>
    Public Function GetEntityObjectsByFechas(FechaInicial As Date, FechaFinal As Date) As List(Of CLS_gMaestraInfo)
        Dim clsMaestra As CLS_MAESTRA
        Dim fecha As String
        Dim dt As DataTable
        Try
            clsMaestra = New CLS_MAESTRA
            clsMaestra.ConnectionString = ho
            hm = clsMaestra.GetHeaderTableName(My.Resources.field_i_identificador)
            fecha = FechaInicial.ToString("yyyyMMdd")
            Dim cadena As String = FechaFinal.ToString("yyyyMMdd")
            dt = SqlHelper.ExecuteDatatable(String.Format(My.Resources.GetValidos_VARIOS_Fechas, hm, My.Resources.field_fechatimbrado, fecha, cadena), ConnectionString)
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    Dim items As New List(Of CLS_gMaestraInfo)
                    For Each row As DataRow In dt.Rows
                        items.Add(Me.GetEntityObjects(row))
                    Next
                    Return items
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the raw DataTable from the GetValidos_VARIOS_Fechas_RFC format string. The format is
    ''' filled with the table, a name chosen from TipoComprobante, both date bounds and the escaped
    ''' RFC. A Nothing RFC is sent as an empty string.
    ''' </summary>
    Public Function GetEntityObjectsByFechas(FechaInicial As Date, FechaFinal As Date, TipoComprobante As String, RFC As String) As DataTable
        Dim clsMaestra As CLS_MAESTRA
        Dim fechaCadena As String
        Try
            clsMaestra = New CLS_MAESTRA
            clsMaestra.ConnectionString = ho
            hm = clsMaestra.GetHeaderTableName(BookName)
            fechaCadena = FechaInicial.ToString("yyyyMMdd")
            Dim cadena As String = FechaFinal.ToString("yyyyMMdd")
            ' The value Recibido selects reREcibidos; any other value, including Nothing, selects
            ' emiDOS.
            Dim tipoNombre As String = IIf(TipoComprobante = "Recibido", "reREcibidos", "emiDOS")
            Return SqlHelper.ExecuteDatatable(String.Format(My.Resources.GetValidos_VARIOS_Fechas_RFC, hm, tipoNombre,
                                              fechaCadena, cadena, If(RFC, String.Empty).Replace("'", "''")), ConnectionString, 900)
        Catch ex As Exception
            Throw New Exception("Ha ocurrido un error al obtener el registro devuelto de la base de datos. " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds an explicit column list from FieldName and filters by stamping date and by Origen,
    ''' mapping rows with the FieldName-aware GetEntityObjects. The header table comes from the
    ''' field_I_TipoXBook resource. An empty table name or no rows gives Nothing.
    ''' </summary>
    Public Function GetEntityObjectsbyFechas2(FechaInicial As Date, FechaFinal As Date, FieldName As CLS_gMaestraInfo.FieldNames,
                                              Optional Origen As String = "'Clientes','Proveedores','Recibos de Nómina'") As List(Of CLS_gMaestraInfo)
        Dim clsMaestra As CLS_MAESTRA
        Dim dt As DataTable
        Dim Parametros As New List(Of SqlClient.SqlParameter)
        Try
            clsMaestra = New CLS_MAESTRA
            clsMaestra.ConnectionString = ho
            hm = clsMaestra.GetHeaderTableName(My.Resources.field_I_TipoXBook)
            If Not String.IsNullOrEmpty(hm) Then
                Dim query As New StringBuilder
                With query
                    ' Every line of the column list ends with a comma except the XML line, which
                    ' must stay last before FROM. Adding a column means keeping that comma pattern
                    ' so the SELECT stays valid.
                    .AppendLine(String.Format("SELECT H.{0}, H.{1}, H.{2}, H.{3}, H.{4},", FieldName.ID, FieldName.AgrupacionId, FieldName.Año, FieldName.Cancelado, FieldName.CanceladoContabilizado))
                    .AppendLine(String.Format("H.{0}, H.{1}, H.{2}, H.{3},", FieldName.ClaveNomina, FieldName.FechaFacturacion, FieldName.FechaGeneracionPoliza, FieldName.FechaPago))
                    .AppendLine(String.Format("H.{0}, H.{1}, H.{2}, H.{3}, H.{4},", FieldName.FechaTimbrado, FieldName.Folio, FieldName.IdPDF, FieldName.Informacion, FieldName.IsValid))
                    .AppendLine(String.Format("H.{0}, H.{1}, H.{2}, H.{3}, H.{4},", FieldName.Iva, FieldName.Mes, FieldName.Moneda, FieldName.Origen, FieldName.PeriodicidadPago))
                    .AppendLine(String.Format("H.{0}, H.{1}, H.{2}, H.{3}, H.{4},", FieldName.PolizaGenerada, FieldName.RazonSocialEmisor, FieldName.RazonSocialReceptor, FieldName.RFCEmisor, FieldName.RFCReceptor))
                    .AppendLine(String.Format("H.{0}, H.{1}, H.{2}, H.{3}, H.{4},", FieldName.Serie, FieldName.Subtotal, FieldName.TipoComprobante, FieldName.TipoDeCambio, FieldName.TipoNomina))
                    .AppendLine(String.Format("H.{0}, H.{1}, ", FieldName.Total, FieldName.uuid))
                    .AppendLine(String.Format("H.{0}, ", FieldName.AcuseCancelado))
                    .AppendLine(String.Format("H.{0}, ", FieldName.Descuento))
                    .AppendLine(String.Format("H.{0}, H.{1}, ", FieldName.ISHPorcentaje, FieldName.ISHImporte))
                    .AppendLine(String.Format("H.{0}, ", FieldName.VersionCFDI))
                    .AppendLine(String.Format("H.{0}, ", FieldName.FormaDePago))
                    .AppendLine(String.Format("H.{0}, ", FieldName.MetodoDePago))
                    .AppendLine(String.Format("H.{0}, ", FieldName.EstatusSAT))
                    .AppendLine(String.Format("H.{0}, ", FieldName.FechaIniSAT))
                    .AppendLine(String.Format("H.{0}, ", FieldName.FechaUltSAT))
                    .AppendLine(String.Format("H.{0} ", FieldName.XML))
                    ' FechaTimbrado is compared as a DATE, so BETWEEN includes the whole final
                    ' day.
                    .AppendLine(String.Format("FROM {0} H WHERE CONVERT(DATE, H.{1}) BETWEEN '{2}' AND '{3}' ", hm, FieldName.FechaTimbrado, FechaInicial.ToString("yyyyMMdd"), FechaFinal.ToString("yyyyMMdd")))
                    ' Parametros is handed to CondicionEn and later sent with the query, so any
                    ' parameter it adds under @Origen reaches SqlHelper. The default Origen is a
                    ' list of three quoted values.
                    .AppendLine("AND H." & CondicionEn(FieldName.Origen, Origen, "@Origen", Parametros))
                End With
                dt = SqlHelper.ExecuteDatatable(query.ToString, ConnectionString, Parametros.ToArray)
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        Dim items As New List(Of CLS_gMaestraInfo)
                        For Each Row As DataRow In dt.Rows
                            items.Add(Me.GetEntityObjects(Row, FieldName))
                        Next
                        Return items
                    End If
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same date filter and format resource as the first date overload, but on the
    ''' BookName header table with the date column taken from FieldName.FechaTimbrado. Each row is
    ''' mapped through the FieldName-aware GetEntityObjects, and an empty result returns Nothing.
    ''' </summary>
    Public Function GetEntityObjectsByFechas(FechaInicial As Date, FechaFinal As Date, FieldName As CLS_gMaestraInfo.FieldNames) As List(Of CLS_gMaestraInfo)
        Dim clsMaestra As CLS_MAESTRA
        Dim dt As DataTable
        Try
            clsMaestra = New CLS_MAESTRA
            clsMaestra.ConnectionString = ho
            hm = clsMaestra.GetHeaderTableName(BookName)
            Dim FechaIn As String = FechaInicial.ToString("yyyyMMdd")
            Dim FechaF As String = FechaFinal.ToString("yyyyMMdd")
            dt = SqlHelper.ExecuteDatatable(String.Format(My.Resources.GetValidos_VARIOS_Fechas, hm, FieldName.FechaTimbrado, FechaIn, FechaF), ConnectionString)
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    Dim items As New List(Of CLS_gMaestraInfo)
                    For Each Row As DataRow In dt.Rows
                        items.Add(Me.GetEntityObjects(Row, FieldName))
                    Next
                    Return items
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
End Namespace

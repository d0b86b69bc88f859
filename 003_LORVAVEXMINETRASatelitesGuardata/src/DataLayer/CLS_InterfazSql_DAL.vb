Imports System.Text
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace DataLayer

Public Class CLS_InterfazSql_DAL

    ''' <summary>
    ''' Backing field for ConnectionString. It stays Nothing unless the constructor or a caller sets
    ''' it, and every method without its own connection argument runs against it.
    ''' </summary>
    Private _ConnectionString As String

    Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property


    ''' <summary>
    ''' The global setting is copied only when it is non-empty, so an instance created before the
    ''' configuration is loaded keeps a Nothing connection string until ConnectionString is
    ''' assigned.
    ''' </summary>
    Sub New()
        'Obtener la cadena de conexión
        If Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
            ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
        End If
    End Sub

    ''' <summary>
    ''' Obtener Los datos de Los Comprobantes aptos para ser exportado
    ''' </summary>
    ''' <param name="TableName">Nombre de Tabla Temporal</param>
    ''' <param name="Fields">Encabezado</param>
    ''' <param name="Filter">Filtros adicionales</param>
    Public Function GetComprobantes(ByVal TableName As String, ByVal Fields As String, ByVal Filter As String) As DataTable
        ' Every failure, including the validation exception below, is rethrown with the "Error
        ' GetComprobantesIGi => " prefix. An empty TableName therefore surfaces as that prefix
        ' followed by the validation message.
        Try

            If String.IsNullOrWhiteSpace(TableName) Then
                Throw New Exception("El tableName es un campo obligatorio")
            End If
            Dim _filter As String = String.Empty
            If Not String.IsNullOrWhiteSpace(Filter) Then
                ' The text MW_HById lands right after the bracketed table name, so it becomes the
                ' table's alias and the filter can refer to columns through it. Without a filter
                ' there is no alias and no WHERE clause.
                _filter = String.Format("MW_HById WHERE {0}", Filter)
            End If

            ' Fields and Filter go into the SQL as given. For example, Fields "UUID, XML",
            ' TableName "Tmp" and Filter "Status='P'" produce SELECT UUID, XML FROM [Tmp] MW_HById
            ' WHERE Status='P'.
            Dim dt As DataTable = SQLHelper.ExecuteDatatable(String.Format("SELECT {0} FROM [{1}] {2}", Fields, TableName, _filter), ConnectionString, 600)

            ' The result is named after the source table so callers holding several tables can
            ' tell them apart.
            dt.TableName = TableName
            Return dt
        Catch ex As Exception
            Throw New Exception(String.Format("Error GetComprobantesIGi => {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Obtener las Columnas de una tabla de la base de datos
    ''' </summary>
    ''' <param name="TableName">Nombre de la tabla</param>
    Public Function GetTableColumns(ByVal TableName As String, Optional vConnectionString As String = "") As List(Of String)
        Try

            If String.IsNullOrWhiteSpace(TableName) Then
                Throw New Exception("El tableName es un campo obligatorio")
            End If
            ' Single quotes in the table name are doubled before it is placed in the string
            ' literal. A non-blank vConnectionString takes precedence over the instance connection
            ' string.
            Dim dt As DataTable = SQLHelper.ExecuteDatatable(String.Format("SELECT COLUMN_NAME FROM information_schema.Columns WHERE TABLE_NAME ='{0}'", Replace(TableName, "'", "''")), If(String.IsNullOrWhiteSpace(vConnectionString), ConnectionString, vConnectionString))

            ' A table with no columns, or a query that gives back no table, yields Nothing rather
            ' than an empty list, so callers must test for Nothing.
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    Dim lstColumnsName As New List(Of String)
                    For Each row As DataRow In dt.Rows
                        lstColumnsName.Add(row("COLUMN_NAME").ToString())
                    Next
                    Return lstColumnsName
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(String.Format("Error GetTableColumns => {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Actualizar el status de un comprobante exportado usando el UUID/Folio unico
    ''' </summary>
    ''' <param name="TableName">Nombre de la tabla donde actualizaremos la cedula</param>
    ''' <param name="UUIDFieldName">Nombre del campo que contiene en UUID/Folio unico</param>
    ''' <param name="UUID">Valor del UUID/Folio unico del CFDI que desea actualizar</param>
    ''' <param name="StatusFieldName">Campo donde se depositara el status de procesamiento</param>
    ''' <param name="Status">Status de procesamiento del CFDI</param>
    Public Function UpdateExternalImportationStatus(ByVal TableName As String, ByVal UUIDFieldName As String, ByVal UUID As String, ByVal StatusFieldName As String, ByVal Status As String) As Integer
        Try

            If String.IsNullOrWhiteSpace(TableName) Then
                Throw New Exception("El nombre de la tabla es requerido")
            End If
            If String.IsNullOrWhiteSpace(UUIDFieldName) Then
                Throw New Exception("El nombre del campo donde se buscara el UUID/Folio unico es requerido")
            End If
            If String.IsNullOrWhiteSpace(UUID) Then
                Throw New Exception("El UUID/Folio unico del CFDI a actualizar es requerido")
            End If
            If String.IsNullOrWhiteSpace(StatusFieldName) Then
                Throw New Exception("El nombre del campo donde se actualizara el status de procesamiento es requerido")
            End If

            ' Only the status value and the UUID are escaped; the table and field names are
            ' inserted verbatim. The len({3}) > 5 condition leaves untouched any row whose key
            ' holds five characters or fewer, so a short UUID updates nothing. The return value is
            ' whatever SQLHelper.ExecuteNonQuery reports.
            Return SQLHelper.ExecuteNonQuery(String.Format(
                                             "UPDATE {0} SET {1}='{2}' WHERE {3}='{4}' AND len({3}) > 5",
                                             TableName,                         '0
                                             StatusFieldName,                   '1
                                             Funciones.sqlEscape(Status),       '2
                                             UUIDFieldName,                     '3
                                             Replace(UUID, "'", "''")           '4
                                             ), ConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("Error UpdateExternalImportationStatus => {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Eliminar los registros que ya estan procesados
    ''' </summary>
    ''' <param name="TableName">Nombre de la tabla origen</param>
    ''' <param name="FieldStatus">Campo que contiene el status del procesamiento</param>
    Public Function DeleteProcessed(ByVal TableName As String, ByVal FieldStatus As String) As Integer
        Try
            ' Removes every row whose status field holds exactly the literal OK. Neither argument
            ' is checked, and both are placed into the statement unchanged.
            Return SQLHelper.ExecuteNonQuery(String.Format("DELETE FROM {0} WHERE {1}='OK'", TableName, FieldStatus), ConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("Error UpdateExternalReImportationStatus => {0}", ex.Message))
        End Try
    End Function


    Public Function GetDatabases() As DataTable
        Try
            ' Lists the database names visible to the login in the connection string, in whatever
            ' order the server returns them.
            Return SQLHelper.ExecuteDatatable("select name from sys.databases", ConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("Error GetDatabases => {0}", ex.Message))
        End Try
    End Function

    Public Function GetTablesName() As DataTable
        Try
            ' Returns the user table names of the database the connection points to, sorted
            ' alphabetically.
            Return SQLHelper.ExecuteDatatable("select name from sys.tables order by name", ConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("Error GetDatabases => {0}", ex.Message))
        End Try
    End Function


    Public Function GetColumnsNameByExternalTable(ByVal TableName As String) As DataTable
        Try
            ' An empty or Nothing name returns Nothing without querying. Otherwise object_id
            ' resolves the name, and a name it cannot resolve yields an empty table rather than an
            ' error.
            If Not String.IsNullOrEmpty(TableName) Then
                Return SQLHelper.ExecuteDatatable(String.Format("SELECT name FROM syscolumns WHERE id = object_id('{0}')", Replace(TableName, "'", "''")), ConnectionString)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("Error GetColumnsNameByExternalTable => {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Obtiene cantidad de CFDI registrados
    ''' </summary>
    ''' <param name="TableName">Nombre de la Tabla</param>
    ''' <param name="Filter">Filtros adicionales</param>
    ''' <param name="_ConnectionString">Cadena de Conexion</param>
    Public Function GetTotalCFDI(ByVal TableName As String, ByVal Filter As String, Optional ByVal _ConnectionString As String = "") As Integer
        Try
            ' An empty optional connection string falls back to the instance one. The same
            ' fallback appears in GetCFDIByRange, GetXMLCFDIByRange and UpdateStatuImport.
            If String.IsNullOrEmpty(_ConnectionString) Then
                _ConnectionString = ConnectionString
            End If
            If Not String.IsNullOrEmpty(Filter) Then
                ' The WHERE keyword is added only for a non-empty filter, so an empty filter
                ' counts the whole table.
                Filter = String.Format("WHERE {0}", Filter)
            End If
            ' The scalar returned by SQLHelper is converted to Integer by the function's return
            ' type.
            Return SQLHelper.ExecuteScalar(String.Format("SELECT COUNT(*) AS ID FROM [{0}] {1}", TableName, Filter), _ConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("Error GetTotalCFDI => {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Obtiene lista de CFDI Registrados
    ''' </summary>
    ''' <param name="TableName">Nombre de la tabla</param>
    ''' <param name="Offset">Indice inicial</param>
    ''' <param name="Top">Cantidad de registros</param>
    ''' <param name="Filter">Filtros adicionales</param>
    ''' <param name="ColumnOrder">Campo de Ordenacion</param>
    ''' <param name="_ConnectionString">Conexion a DB</param>
    Public Function GetCFDIByRange(ByVal TableName As String, ByVal Offset As Integer, ByVal Top As Integer, ByVal Filter As String, ByVal ColumnOrder As String, Optional ByVal _ConnectionString As String = "") As DataTable
        Try
            If String.IsNullOrEmpty(_ConnectionString) Then
                _ConnectionString = ConnectionString
            End If
            If Not String.IsNullOrEmpty(Filter) Then
                Filter = String.Format("WHERE {0}", Filter)
            End If
            ' Rows are numbered by ColumnOrder after the filter is applied, so numbering covers
            ' matching rows only. At most Top rows with a number above Offset are returned. With
            ' Offset 20 and Top 10, up to ten rows numbered from 21 upward come back. Offset
            ' therefore counts skipped rows, starting at zero. The computed ID column is included
            ' in the result alongside the table's own columns.
            Return SQLHelper.ExecuteDatatable(String.Format("SELECT TOP {4} * FROM (SELECT ROW_NUMBER() OVER(ORDER BY {2}) AS ID, * FROM [{0}] {1}) AS RowFiltered WHERE  RowFiltered.ID > {3} ", TableName, Filter, ColumnOrder, Offset, Top), _ConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("Error GetTotalCFDI => {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Obtiene lista de CFDI Registrados
    ''' </summary>
    ''' <param name="TableName">Nombre de la tabla</param>
    ''' <param name="Offset">Indice inicial</param>
    ''' <param name="Top">Cantidad de registros</param>
    ''' <param name="Columns">Listado de campos(XML,UUID,...)</param>
    ''' <param name="Filter">Filtros adicionales</param>
    ''' <param name="ColumnOrder">Campo de Ordenacion</param>
    ''' <param name="_ConnectionString">Conexion a DB</param>
    Public Function GetXMLCFDIByRange(ByVal TableName As String, ByVal Offset As Integer, ByVal Top As Integer, ByVal Columns As String, ByVal Filter As String, ByVal ColumnOrder As String, Optional ByVal _ConnectionString As String = "") As DataTable
        Try
            If String.IsNullOrEmpty(_ConnectionString) Then
                _ConnectionString = ConnectionString
            End If
            If Not String.IsNullOrEmpty(Filter) Then
                Filter = String.Format("WHERE {0}", Filter)
            End If
            ' This is the same paging as GetCFDIByRange, but only the columns listed in Columns
            ' are returned. That list may also name the computed ID column.
            Return SQLHelper.ExecuteDatatable(String.Format("SELECT TOP {4} {5} FROM (SELECT ROW_NUMBER() OVER(ORDER BY {2}) AS ID, * FROM [{0}] {1}) AS RowFiltered WHERE  RowFiltered.ID > {3} ", TableName, Filter, ColumnOrder, Offset, Top, Columns), _ConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("Error GetTotalCFDI => {0}", ex.Message))
        End Try
    End Function


    ''' <summary>
    ''' The declared return type is String, so the affected-row count from ExecuteNonQuery, or the 0
    ''' below, reaches the caller as text.
    ''' </summary>
    Public Function UpdateStatuImport(TableName As String, List As String, ColumnUpdate As String, ColumnKey As String, ValueUpdate As String, Optional ByVal _ConnectionString As String = "") As String
        Dim updateStatement As StringBuilder
        Dim dNow As DateTime
        Try

            If String.IsNullOrEmpty(_ConnectionString) Then
                _ConnectionString = Me.ConnectionString
            End If
            ' When either List or TableName is empty, nothing is executed or logged and 0 is
            ' returned.
            If Not String.IsNullOrEmpty(List) AndAlso Not String.IsNullOrEmpty(TableName) Then
                updateStatement = New StringBuilder()
                ' List must already be a comma-separated set of key literals, and ValueUpdate must
                ' already be a valid SQL literal, including quotes for text. The trailing
                ' condition skips rows that already hold the value, so the count reflects only
                ' rows actually changed. For example, table T, List "1,2", key Id, column Status
                ' and value 1 give: Update T set Status=1 where Id in (1,2) and Status<>1.
                updateStatement.AppendFormat("Update {0} set {4}={1} where {2} in ({3}) and {4}<>{1}", TableName, ValueUpdate, ColumnKey, List, ColumnUpdate)
                dNow = DateTime.Now
                ' The statement is written to a log file at the root of drive C before it is
                ' executed. The file name carries the local date in yyyyMMdd form, so every call
                ' on the same day targets the same file.
                CLS_FileAccess.WriteTextFile(String.Format("C:\CFDILOG01__{0}.LOG", dNow.ToString("yyyyMMdd")), updateStatement.ToString())
                Return SqlHelper.ExecuteNonQuery(updateStatement.ToString, _ConnectionString)
            Else
                Return 0
            End If

        Catch ex As Exception
            ' Only the message of the caught exception is carried into the new one; no inner
            ' exception is attached.
            Throw New Exception(String.Format("Error UpdateStatuImport => {0}", ex.Message))
        End Try
    End Function

End Class

End Namespace

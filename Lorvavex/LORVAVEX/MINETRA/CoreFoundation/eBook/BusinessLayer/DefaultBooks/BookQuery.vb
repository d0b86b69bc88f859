Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
    ''' <summary>Búsqueda común de los libros predeterminados.</summary>
    Friend Module BookQuery
        ''' <summary>Renglones del libro BookName cuya columna Column vale alguno de Values (y Column2 vale Value2 si se da); Nothing si el libro no está en el catálogo.</summary>
        Friend Function FindRows(ByVal BookName As String, ByVal ConnectionString As String, ByVal Transaction As CLS_SqlCommandWithTransaction, ByVal Column As String, ByVal Values As IEnumerable(Of String), Optional ByVal Column2 As String = Nothing, Optional ByVal Value2 As String = Nothing) As DataTable
            Dim TableName As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetBook(BookName, Transaction).HeaderTable
            If TableName = "" Then Return Nothing
            Dim lParameters As List(Of SqlParameter) = Values.Select(Function(v, i) New SqlParameter("@v" & i, If(v, ""))).ToList
            If lParameters.Count = 0 Then lParameters.Add(New SqlParameter("@v0", DBNull.Value))
            Dim sQuery As String = String.Format("SELECT * FROM [{0}] WHERE [{1}] IN ({2})", TableName, Column, String.Join(", ", lParameters.Select(Function(p) p.ParameterName)))
            If Column2 IsNot Nothing Then sQuery &= String.Format(" AND [{0}] = @w", Column2) : lParameters.Add(New SqlParameter("@w", If(Value2, "")))
            Return If(Transaction Is Nothing, SqlHelper.ExecuteDatatable(sQuery, ConnectionString, lParameters.ToArray), Transaction.ExecuteDatable(sQuery, lParameters.ToArray))
        End Function

        ''' <summary>Agrega al libro BookName un renglón con las propiedades de texto de Info, cada una en la columna de su nombre.</summary>
        Friend Sub InsertRow(ByVal BookName As String, ByVal ConnectionString As String, ByVal Info As Object)
            Dim TableName As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            If TableName = "" Then Throw New Exception(String.Format("El libro {0} no está en el catálogo", BookName))
            Dim lProperties = Info.GetType.GetProperties.Where(Function(p) p.PropertyType Is GetType(String)).ToList
            Dim sQuery As String = String.Format("INSERT INTO [{0}] ({1}) VALUES ({2})", TableName, String.Join(", ", lProperties.Select(Function(p) "[" & p.Name & "]")),
                                                 String.Join(", ", lProperties.Select(Function(p, i) "@p" & i)))
            SqlHelper.ExecuteNonQuery(sQuery, ConnectionString, lProperties.Select(Function(p, i) New SqlParameter("@p" & i, If(p.GetValue(Info), ""))).ToArray)
        End Sub
    End Module
End Namespace

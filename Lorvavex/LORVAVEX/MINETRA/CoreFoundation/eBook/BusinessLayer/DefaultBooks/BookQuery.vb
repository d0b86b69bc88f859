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
    End Module
End Namespace

Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    Public Class CLS_Book
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>Busca el libro por nombre en el catálogo; un libro desconocido da un CLS_BookInfo vacío.</summary>
        Public Function GetBook(ByVal BookName As String) As CLS_BookInfo
            Return New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetBook(BookName)
        End Function

        ''' <summary>Nombre del libro con ese Id; vacío si no está en el catálogo.</summary>
        Public Function GetBookName(ByVal BookId As Integer) As String
            Return New DataLayer.CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetBook(BookId).Name
        End Function

        ''' <summary>Id del libro con ese nombre; 0 si no está en el catálogo.</summary>
        Public Function GetId(ByVal BookName As String) As Integer
            Return GetBook(BookName).Id
        End Function

        ''' <summary>Corre la consulta dada (SQL que busca el libro): True si da algún renglón.</summary>
        Public Function ChkifBookExists(ByVal Query As String) As Boolean
            Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Query, ConnectionString).Rows.Count > 0
        End Function

        ''' <summary>Busca el libro por Id en el catálogo; un libro desconocido da un CLS_BookInfo vacío.</summary>
        Public Function GetBook(ByVal BookId As Integer) As CLS_BookInfo
            Return New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetBook(BookId)
        End Function

        ''' <summary>Id del libro con ese nombre; 0 si no está en el catálogo.</summary>
        Public Function GetBookId(ByVal BookName As String) As Integer
            Return GetId(BookName)
        End Function
    End Class
End Namespace

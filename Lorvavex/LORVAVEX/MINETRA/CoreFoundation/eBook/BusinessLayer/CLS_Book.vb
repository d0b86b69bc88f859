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
    End Class
End Namespace

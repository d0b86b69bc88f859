Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    Public Class CLS_Book
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>Busca el libro por nombre en el catálogo; un libro desconocido da un CLS_BookInfo vacío.</summary>
        Public Function GetBook(ByVal BookName As String) As CLS_BookInfo
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT Id, Name, HeaderTable, DetailTable FROM eBooks WHERE Name = @Name", ConnectionString, New SqlParameter("@Name", BookName))
            If dt.Rows.Count = 0 Then Return New CLS_BookInfo
            Dim dr As DataRow = dt.Rows(0)
            Return New CLS_BookInfo With {.Id = CInt(dr("Id")), .Name = dr("Name").ToString, .HeaderTable = dr("HeaderTable").ToString, .DetailTable = dr("DetailTable").ToString}
        End Function

        ''' <summary>Nombre del libro con ese Id; vacío si no está en el catálogo.</summary>
        Public Function GetBookName(ByVal BookId As Integer) As String
            Return New DataLayer.CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetBook(BookId).Name
        End Function
    End Class
End Namespace

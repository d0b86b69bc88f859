Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    ''' <summary>Registros (encabezados) de un libro del catálogo que cumplen un filtro SQL.</summary>
    Public Class CLS_BookDataset
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        Public Property HeaderTable As DataTable

        ''' <summary>Filter es la condición WHERE sobre la tabla de encabezado del libro; un libro que no está en el catálogo deja HeaderTable en Nothing.</summary>
        Public Sub New(ByVal BookId As Integer, ByVal Filter As String)
            Dim oBook As CLS_BookInfo = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetBook(BookId)
            If oBook.HeaderTable = "" Then Return
            HeaderTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE {1}", oBook.HeaderTable, Filter), ConnectionString)
        End Sub
    End Class
End Namespace

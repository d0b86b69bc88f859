Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
    ''' <summary>Libro de trabajadores ("TODOS.CP.CLIENTES", el de CLS_AdditionalComponentsBAL.eTrabajador).</summary>
    Public Class Trabajador
        Friend Const BookName As String = "TODOS.CP.CLIENTES"
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>Los trabajadores con el RFC dado; Nothing si el libro no está en el catálogo.</summary>
        Public Function FindBy(ByVal Client As CLS_ClientInfo) As List(Of CLS_ClientInfo)
            Dim dt As DataTable = FindRows(BookName, ConnectionString, Nothing, "RFC", {Client.RFC})
            If dt Is Nothing Then Return Nothing
            Return (From dr As DataRow In dt.Rows Select New CLS_ClientInfo With {.RFC = dr("RFC").ToString}).ToList
        End Function
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
    ''' <summary>Cliente del libro de clientes.</summary>
    Public Class CLS_ClientInfo
        Public Property RFC As String = ""
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
    ''' <summary>Proveedor del libro de proveedores.</summary>
    Public Class CLS_SupplierInfo
        Public Property RFC As String = ""
    End Class
End Namespace

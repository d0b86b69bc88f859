Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
    ''' <summary>Producto de un libro de productos.</summary>
    Public Class CLS_ProductInfo
        Public Property Code As String = ""
        ''' <summary>
        ''' Has the same name as the RFCProveedor column constant in
        ''' CLS_TemplateFields.eProductSupplier.
        ''' </summary>
        Public Property RFCProveedor As String = ""
        Public Property BarCode As String = ""
    End Class
End Namespace

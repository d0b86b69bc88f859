Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
    ''' <summary>Columnas de los libros predeterminados; sus nombres no están en el repositorio.</summary>
    Public Class CLS_TemplateFields
        ''' <summary>
        ''' Names of the columns of the product-by-supplier book, one constant per column; the book
        ''' name is eBookNames.eProductSupplier and its subset is ProductSupplierSS.NewQuery.
        ''' </summary>
        Public Class eProductSupplier
            Public Const Code As String = ""
            ''' <summary>
            ''' Has the same name as CLS_ProductInfo.RFCProveedor, as Code does with
            ''' CLS_ProductInfo.Code.
            ''' </summary>
            Public Const RFCProveedor As String = ""
            Public Const Nombre As String = ""
            Public Const FirstName As String = ""
            Public Const Amount As String = ""
            Public Const DefaultTaxRate As String = ""
            Public Const CustomsInfo As String = ""
            Public Const DefaultApplytax As String = ""
            Public Const ComponentUnit As String = ""
            Public Const UnitPrice As String = ""
        End Class
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
    ''' <summary>Códigos de subconjunto del libro de productos por proveedor (el de eProductSupplier.SubsetCode).</summary>
    Public Class ProductSupplierSS
        Public Const NewQuery As String = "eProductSupplier_Guardata_Subset"
    End Class
End Namespace

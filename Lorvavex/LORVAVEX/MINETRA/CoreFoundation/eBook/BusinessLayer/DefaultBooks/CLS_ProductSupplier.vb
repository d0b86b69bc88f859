Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
    ''' <summary>Libro de productos por proveedor.</summary>
    Public Class CLS_ProductSupplier
        ''' <summary>
        ''' Defaults to the system connection. FindBy uses it to find the book in the catalog, and
        ''' also for the query itself when no transaction is passed.
        ''' </summary>
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>Los productos con esa clave del proveedor con ese RFC; Nothing si el libro no está en el catálogo.</summary>
        Public Function FindBy(ByVal Product As CLS_ProductInfo, Optional ByVal Transaction As CLS_SqlCommandWithTransaction = Nothing) As List(Of CLS_ProductInfo)
            ' The book name is GuardataV1 joined to the eProductSupplier name. A row must match
            ' both the product code and the supplier RFC, and FindRows sends a Nothing code or RFC
            ' as an empty string.
            Dim dt As DataTable = FindRows(CLS_VersionBooks.GuardataV1 & eBookNames.eProductSupplier, ConnectionString, Transaction, CLS_TemplateFields.eProductSupplier.Code, {Product.Code},
                                           CLS_TemplateFields.eProductSupplier.RFCProveedor, Product.RFCProveedor)
            ' Nothing means the book is not in the catalog. A book with no matching rows gives an
            ' empty list instead.
            If dt Is Nothing Then Return Nothing
            ' Only the code and the supplier RFC are copied back from each row.
            Return (From dr As DataRow In dt.Rows Select New CLS_ProductInfo With {.Code = dr(CLS_TemplateFields.eProductSupplier.Code).ToString, .RFCProveedor = dr(CLS_TemplateFields.eProductSupplier.RFCProveedor).ToString}).ToList
        End Function
    End Class
End Namespace

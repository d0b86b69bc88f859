Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
    ''' <summary>Libro de conceptos de nómina (DataModels.eBook): percepciones, deducciones, horas extra e incapacidades, cada categoría con su código de barras.</summary>
    Public Class CLS_ProductTrabajadorBAL
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>Códigos de barras de cada categoría y clasificación de sus renglones; sus valores no están en el repositorio.</summary>
        Public Const Guardata_Product_Code As String = ""
        Public Const Guardata_Deduction_Product_Code As String = ""
        Public Const Guardata_Extra_Hour_Product_Code As String = ""
        Public Const Guardata_Incapacity_Product_Code As String = ""
        Public Const Guardata_Book_Subset As String = ""

        ''' <summary>Los conceptos con esa clave y ese código de barras; Nothing si el libro no está en el catálogo.</summary>
        Public Function FindBy(ByVal Product As CLS_ProductInfo) As List(Of CLS_ProductInfo)
            Dim dt As DataTable = FindRows(DataModels.eBook, ConnectionString, Nothing, DataModels.CFDConcept_ComponentId, {Product.Code}, DataModels.CFDConcept_Barcode, Product.BarCode)
            If dt Is Nothing Then Return Nothing
            Return (From dr As DataRow In dt.Rows Select New CLS_ProductInfo With {.Code = dr(DataModels.CFDConcept_ComponentId).ToString, .BarCode = dr(DataModels.CFDConcept_Barcode).ToString}).ToList
        End Function
    End Class
End Namespace

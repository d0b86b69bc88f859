Imports CoreFramework.CoreProduction.DATA
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
    ''' <summary>Libro de productos (CLS_CoreCommandStrings.TABLE_eProduct). Los nombres de sus columnas no están en el repositorio.</summary>
    Public Class CLS_ProductBAL
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>Marca que distingue en el texto un CFDI 3.2 de un 3.3 (ambos usan el espacio de nombres http://www.sat.gob.mx/cfd/3): su atributo de versión, como cfdv3_2/cfdv3_3.Comprobante.VersionCfd.</summary>
        Public Const CFD_3_2_Namespace As String = "version=""3.2"""
        Public Const CFD_3_3_Namespace As String = "Version=""3.3"""
        Public Const IDENTIFICACION_COL As String = ""
        Public Const UNIDAD_COL As String = ""
        Public Const DESCRIPCION_COL As String = ""
        Public Const PRECIO_DE_LISTA_COL As String = ""
        ''' <summary>Principio y fin del filtro por clave de producto (HeaderTable.Select).</summary>
        Public Const CONCEPT_COL As String = ""
        Public Const END_COL As String = ""
        ''' <summary>Clave de los conceptos sin noIdentificacion.</summary>
        Public Const NO_IDENTIFICACION_DEFAULT As String = ""

        ''' <summary>Los productos con alguna de esas claves; Nothing si el libro no está en el catálogo.</summary>
        Public Function FindByCodes(ByVal Codes As List(Of String)) As List(Of CLS_ProductInfo)
            Return Products(FindRows(CLS_CoreCommandStrings.TABLE_eProduct, ConnectionString, Nothing, IDENTIFICACION_COL, Codes))
        End Function

        Public Function FindBy(ByVal Product As CLS_ProductInfo, ByVal Transaction As CLS_SqlCommandWithTransaction) As List(Of CLS_ProductInfo)
            Return Products(FindRows(CLS_CoreCommandStrings.TABLE_eProduct, ConnectionString, Transaction, IDENTIFICACION_COL, {Product.Code}))
        End Function

        Private Function Products(ByVal dt As DataTable) As List(Of CLS_ProductInfo)
            If dt Is Nothing Then Return Nothing
            Return (From dr As DataRow In dt.Rows Select New CLS_ProductInfo With {.Code = dr(IDENTIFICACION_COL).ToString}).ToList
        End Function
    End Class
End Namespace

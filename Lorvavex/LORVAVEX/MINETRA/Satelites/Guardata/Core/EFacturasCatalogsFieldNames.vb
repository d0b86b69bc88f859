Namespace LORVAVEX.MINETRA.Satelites.Guardata.Core
    ' Column names that the payment catalogs share with the eFacturas books.
    Public Class EFacturasCatalogsFieldNames
        Public Const OperacionID As String = "IDENC"
        Public Const IsGenerated As String = "Generated"
        Public Const ComprobanteId As String = "Comprobante"
        Public Const ComprobanteBookId As String = "BookId"
    End Class
End Namespace

Imports LORVAVEX.MINETRA.Satelites.NorlaVik.DataLayer.Complementos

Namespace BusinessLayer.Complementos
    ''' <summary>Complementos de recepción de pagos a través de CLS_RecepcionPagosDAO.</summary>
    Public Class CLS_RecepcionPagosBAL
        Private _RecepcionPagosDAO As New CLS_RecepcionPagosDAO

        ''' <summary>El renglón con el XML del comprobante de pago UUID de la operación Num_Doc (Nothing si no está).</summary>
        Public Function GetCFDXMLByPagos(ByVal Num_Doc As String, ByVal UUID As String) As DataRow
            Return _RecepcionPagosDAO.GetCFDXMLFactByPago(Num_Doc, UUID)
        End Function
    End Class
End Namespace

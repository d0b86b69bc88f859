Namespace CFDLib.Entities.Complementos.RecepcionPagos
    ''' <summary>Pago del complemento de recepción de pagos 1.0 (pago10:Pago) en el modelo de la librería de facturación.</summary>
    Public Class CLS_Pago
        ''' <summary>
        ''' Attributes are kept as strings, so whoever uses the dates, rates and amounts must
        ''' convert them.
        ''' </summary>
        Public Property FechaPago As String = ""
        Public Property FormaDePagoP As String = ""
        Public Property MonedaP As String = ""
        Public Property TipoCambioP As String = ""
        Public Property Monto As String = ""
        Public Property NumOperacion As String = ""
        Public Property RfcEmisorCtaOrd As String = ""
        Public Property NomBancoOrdExt As String = ""
        Public Property CtaOrdenante As String = ""
        Public Property RfcEmisorCtaBen As String = ""
        Public Property CtaBeneficiario As String = ""
        ''' <summary>
        ''' TipoCadPago, CertPago, CadPago and SelloPago describe the payment chain of an electronic
        ''' transfer. By the standard, they appear together or not at all.
        ''' </summary>
        Public Property TipoCadPago As String = ""
        Public Property CertPago As String = ""
        Public Property CadPago As String = ""
        Public Property SelloPago As String = ""
        ''' <summary>
        ''' Both lists are created with the object, so callers can add related documents and taxes
        ''' without checking for Nothing.
        ''' </summary>
        Public Property Documentos As New List(Of CLS_DoctoRelacionado)
        Public Property Impuestos As New List(Of CLS_Impuestos)
    End Class
End Namespace

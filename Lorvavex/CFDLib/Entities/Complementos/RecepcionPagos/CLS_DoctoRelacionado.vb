Namespace CFDLib.Entities.Complementos.RecepcionPagos
    ''' <summary>Documento relacionado de un pago (pago10:DoctoRelacionado).</summary>
    Public Class CLS_DoctoRelacionado
        ''' <summary>
        ''' IdDocumento holds the fiscal folio (UUID) of the paid invoice. Every value is kept as
        ''' the XML's text, so amounts and rates are not parsed here.
        ''' </summary>
        Public Property IdDocumento As String = ""
        Public Property Serie As String = ""
        Public Property Folio As String = ""
        Public Property MonedaDR As String = ""
        Public Property TipoCambioDR As String = ""
        Public Property MetodoDePagoDR As String = ""
        Public Property NumParcialidad As String = ""
        Public Property ImpSaldoAnt As String = ""
        Public Property ImpPagado As String = ""
        ''' <summary>
        ''' By the payment standard, ImpSaldoInsoluto equals ImpSaldoAnt minus ImpPagado: a balance
        ''' of 1000 less a payment of 400 leaves 600.
        ''' </summary>
        Public Property ImpSaldoInsoluto As String = ""
    End Class
End Namespace

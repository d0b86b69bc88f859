Namespace gDATA.BusinessLayer.Knowledge
    ''' <summary>Nombres de los complementos del CFDI con que se marcan los complementos de un comprobante.</summary>
    Public Class TaxKeyWords
        ''' <summary>Complemento de recepción de pagos 1.0 (nodo pago10:Pagos).</summary>
        Public Const Complemento_Pagos_10 As String = "pago10:Pagos"
    End Class
End Namespace

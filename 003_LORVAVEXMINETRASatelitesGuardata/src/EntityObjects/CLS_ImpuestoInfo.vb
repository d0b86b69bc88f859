' Plain holder for one tax line: a tax name with its rate and amount, both Decimal.
Namespace EntityObjects
    Public Class CLS_ImpuestoInfo

#Region "Propiedades"

        Public Property Id As Integer
        Public Property Impuesto As String
        Public Property Tasa As Decimal
        Public Property Importe As Decimal

#End Region

    End Class
End Namespace

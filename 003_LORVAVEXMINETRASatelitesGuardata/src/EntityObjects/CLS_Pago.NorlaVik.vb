Namespace EntityObjects
    Partial Public Class CLS_Pago

        ''' <summary>
        ''' The account, both amounts and the control number are all text, not numbers, and start as
        ''' empty strings.
        ''' </summary>
        Public Property CuentaPago As String = String.Empty
        Public Property TotalPropina As String = String.Empty
        Public Property GranTotalPago As String = String.Empty
        Public Property NoDeControl As String = String.Empty

    End Class
End Namespace

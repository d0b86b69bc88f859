Namespace EntityObjects.Complementos
    ''' <summary>
    ''' Its Domicilio is a CLS_DomicilioInfo, where NumeroExterior and NumeroInterior alias
    ''' noExterior and noInterior.
    ''' </summary>
    Public Class CLS_Receptor

#Region "Propiedades"

        Public Property Curp As String = String.Empty
        Public Property NumRegIdTrib As String = String.Empty
        Public Property Domicilio As New CLS_DomicilioInfo

#End Region

    End Class
End Namespace

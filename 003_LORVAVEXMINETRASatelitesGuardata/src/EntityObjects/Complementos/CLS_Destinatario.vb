Namespace EntityObjects.Complementos
    ''' <summary>
    ''' Like CLS_Receptor it has NumRegIdTrib and an address created with it, and adds Rfc and
    ''' Nombre, which CLS_Receptor lacks.
    ''' </summary>
    Public Class CLS_Destinatario

#Region "Propiedades"

        Public Property NumRegIdTrib As String = String.Empty
        Public Property Rfc As String = String.Empty
        Public Property Curp As String = String.Empty
        Public Property Nombre As String = String.Empty
        Public Property Domicilio As New CLS_DomicilioInfo

#End Region

    End Class
End Namespace

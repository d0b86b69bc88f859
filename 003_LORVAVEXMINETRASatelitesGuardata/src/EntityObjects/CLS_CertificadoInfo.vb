Namespace EntityObjects
    Public Class CLS_CertificadoInfo

        Public Property Id As Integer = 0
        Public Property SerialNumber As String = String.Empty
        ''' <summary>
        ''' A new certificate starts active, while ValidTo stays Date.MinValue until set.
        ''' </summary>
        Public Property Active As Boolean = True
        Public Property ValidTo As Date

    End Class
End Namespace

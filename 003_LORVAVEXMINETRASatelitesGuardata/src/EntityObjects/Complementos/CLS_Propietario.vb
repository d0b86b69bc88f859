Namespace EntityObjects.Complementos
    ''' <summary>
    ''' Unlike the other parties, it has no Domicilio, only two texts.
    ''' </summary>
    Public Class CLS_Propietario

#Region "Propiedades"

        Public Property NumRegIdTrib As String = String.Empty
        Public Property ResidenciaFiscal As String = String.Empty

#End Region

    End Class
End Namespace

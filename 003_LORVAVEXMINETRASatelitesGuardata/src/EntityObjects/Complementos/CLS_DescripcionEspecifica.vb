Namespace EntityObjects.Complementos
    ''' <summary>
    ''' An element of CLS_Mercancia.DescripcionesEspecificas; its four texts start empty rather than
    ''' Nothing.
    ''' </summary>
    Public Class CLS_DescripcionEspecifica

#Region "Propiedades"

        Public Property Marca As String = String.Empty
        Public Property Modelo As String = String.Empty
        Public Property SubModelo As String = String.Empty
        Public Property NumeroSerie As String = String.Empty

#End Region

    End Class
End Namespace

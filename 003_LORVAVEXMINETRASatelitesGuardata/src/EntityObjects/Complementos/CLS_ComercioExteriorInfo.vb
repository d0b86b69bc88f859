Namespace EntityObjects.Complementos
    ''' <summary>
    ''' Root of the foreign-trade complement: the four parties and the Mercancias list are created
    ''' with each instance, so nested fields such as Emisor.Domicilio can be set without creating
    ''' objects first.
    ''' </summary>
    Public Class CLS_ComercioExteriorInfo

#Region "Propiedades"

        Public Property Version As String = String.Empty
        Public Property TipoOperacion As String = String.Empty
        Public Property ClaveDePedimento As String = String.Empty
        ''' <summary>
        ''' Nullable: Nothing means no value was given, which stays distinct from 0; Subdivision
        ''' works the same way.
        ''' </summary>
        Public Property CertificadoOrigen As Integer?
        Public Property NumCertificadoOrigen As String = String.Empty
        Public Property NumeroExportadorConfiable As String = String.Empty
        Public Property Incoterm As String = String.Empty
        Public Property Subdivision As Integer?
        Public Property Observaciones As String = String.Empty
        Public Property TipoCambioUSD As Decimal = 0
        Public Property TotalUSD As Decimal = 0
        Public Property MotivoTraslado As String = String.Empty
        Public Property Emisor As New CLS_Emisor
        Public Property Receptor As New CLS_Receptor
        Public Property Propietario As New CLS_Propietario
        Public Property Destinatario As New CLS_Destinatario
        Public Property Mercancias As New List(Of CLS_Mercancia)

#End Region

    End Class
End Namespace

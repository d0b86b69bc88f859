Imports System.Xml.Serialization

Namespace EntityObjects.DIOT
    ''' <summary>
    ''' Shipping guide of a declaration. This class uses PatenteAduanal and NumeroPedimento, for
    ''' both properties and columns, where the other record classes use Patente and Pedimento.
    ''' </summary>
    Public Class CLS_Guias_Info

#Region "Propiedades"

        ''' <summary>
        ''' Propiedad Num_Doc
        ''' </summary>
        Public Property Id As Integer

        ''' <summary>
        ''' Propiedad Clave
        ''' </summary>
        Public Property Clave As String

        ''' <summary>
        ''' Propiedad PatenteAduanal
        ''' </summary>
        Public Property PatenteAduanal As String

        ''' <summary>
        ''' Propiedad NumeroPedimento
        ''' </summary>
        Public Property NumeroPedimento As String

        ''' <summary>
        ''' Propiedad SeccionAduanera
        ''' </summary>
        Public Property SeccionAduanera As String

        ''' <summary>
        ''' Propiedad NumeroGuia
        ''' </summary>
        Public Property NumeroGuia As String

        ''' <summary>
        ''' Propiedad TipoGuia
        ''' </summary>
        Public Property TipoGuia As String

        ''' <summary>
        ''' Propiedad FechaPagoReal
        ''' </summary>
        Public Property FechaPagoReal As Date

#End Region

        Public Class FieldNames

#Region "Propiedades"

            Public Const Id As String = "Num_Doc"

            Public Const Clave As String = "Clave"

            ''' <summary>
            ''' These two column names differ from the sibling classes. Code that reads several
            ''' record kinds by one shared column name will not find them here.
            ''' </summary>
            Public Const PatenteAduanal As String = "PatenteAduanal"

            Public Const NumeroPedimento As String = "NumeroPedimento"

            Public Const SeccionAduanera As String = "SeccionAduanera"

            Public Const NumeroGuia As String = "NumeroGuia"

            Public Const TipoGuia As String = "TipoGuia"

            Public Const FechaPagoReal As String = "FechaPagoReal"

#End Region

        End Class

    End Class
End Namespace

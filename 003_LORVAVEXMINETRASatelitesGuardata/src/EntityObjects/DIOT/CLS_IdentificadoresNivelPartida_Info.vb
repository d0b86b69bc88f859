Imports System.Xml.Serialization

Namespace EntityObjects.DIOT
    ''' <summary>
    ''' Item-level case identifier. ClaveCaso, IdentificadorCaso and ComplementoCaso belong to the
    ''' item given by Fraccion and SecuenciaFraccion within a declaration.
    ''' </summary>
    Public Class CLS_IdentificadoresNivelPartida_Info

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
        ''' Propiedad Patente
        ''' </summary>
        Public Property Patente As String

        ''' <summary>
        ''' Propiedad Pedimento
        ''' </summary>
        Public Property Pedimento As String

        ''' <summary>
        ''' Propiedad SeccionAduanera
        ''' </summary>
        Public Property SeccionAduanera As String

        ''' <summary>
        ''' Propiedad Fraccion
        ''' </summary>
        Public Property Fraccion As String

        ''' <summary>
        ''' Propiedad SecuenciaFraccion
        ''' </summary>
        Public Property SecuenciaFraccion As Double

        ''' <summary>
        ''' Propiedad ClaveCaso
        ''' </summary>
        Public Property ClaveCaso As String

        ''' <summary>
        ''' Propiedad IdentificadorCaso
        ''' </summary>
        Public Property IdentificadorCaso As String

        ''' <summary>
        ''' Propiedad ComplementoCaso
        ''' </summary>
        Public Property ComplementoCaso As String

        ''' <summary>
        ''' Propiedad FechaPagoReal
        ''' </summary>
        Public Property FechaPagoReal As Date

#End Region

        Public Class FieldNames

#Region "Propiedades"

            Public Const Id As String = "Num_Doc"

            Public Const Clave As String = "Clave"

            Public Const Patente As String = "Patente"

            Public Const Pedimento As String = "Pedimento"

            Public Const SeccionAduanera As String = "SeccionAduanera"

            Public Const Fraccion As String = "Fraccion"

            ''' <summary>
            ''' SecuenciaFraccion is held as Double, not Integer. Equality tests or lookups on it
            ''' should allow for that type.
            ''' </summary>
            Public Const SecuenciaFraccion As String = "SecuenciaFraccion"

            Public Const ClaveCaso As String = "ClaveCaso"

            Public Const IdentificadorCaso As String = "IdentificadorCaso"

            Public Const ComplementoCaso As String = "ComplementoCaso"

            ''' <summary>
            ''' FechaPagoReal is a Date, a value type. When no value is set it holds 1 January 0001
            ''' rather than Nothing.
            ''' </summary>
            Public Const FechaPagoReal As String = "FechaPagoReal"

#End Region

        End Class

    End Class
End Namespace

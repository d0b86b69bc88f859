Imports System.Xml.Serialization

Namespace EntityObjects.DIOT
    ''' <summary>
    ''' One date of a declaration, tagged by TipoFecha. FechaOperacion and FechaValidacionPagoR are
    ''' Date values and cannot be Nothing. When unset they hold the Date default of 1 January 0001.
    ''' </summary>
    Public Class CLS_FechaPedimento_Info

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
        ''' Propiedad TipoFecha
        ''' </summary>
        Public Property TipoFecha As String

        ''' <summary>
        ''' Propiedad FechaOperacion
        ''' </summary>
        Public Property FechaOperacion As Date

        ''' <summary>
        ''' Propiedad FechaValidacionPagoR
        ''' </summary>
        Public Property FechaValidacionPagoR As Date

#End Region

        Public Class FieldNames

#Region "Propiedades"

            ''' <summary>
            ''' Maps to "Num_Doc", as in the other record classes.
            ''' </summary>
            Public Const Id As String = "Num_Doc"

            Public Const Clave As String = "Clave"

            Public Const Patente As String = "Patente"

            Public Const Pedimento As String = "Pedimento"

            Public Const SeccionAduanera As String = "SeccionAduanera"

            Public Const TipoFecha As String = "TipoFecha"

            Public Const FechaOperacion As String = "FechaOperacion"

            Public Const FechaValidacionPagoR As String = "FechaValidacionPagoR"

#End Region

        End Class

    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks
    ''' <summary>Cliente del libro de clientes.</summary>
    Public Class CLS_ClientInfo
        Public Property RFC As String = ""
        ''' <summary>Nombre y domicilio: cada propiedad es la columna del mismo nombre del libro.</summary>
        Public Property NombreComercial As String = ""
        Public Property RazonSocial As String = ""
        Public Property Calle As String = ""
        Public Property NoExterior As String = ""
        Public Property NoInterior As String = ""
        Public Property Referencia As String = ""
        Public Property Colonia As String = ""
        Public Property Localidad As String = ""
        Public Property Municipio As String = ""
        Public Property Estado As String = ""
        Public Property Pais As String = ""
        Public Property CodigoPostal As String = ""
    End Class
End Namespace

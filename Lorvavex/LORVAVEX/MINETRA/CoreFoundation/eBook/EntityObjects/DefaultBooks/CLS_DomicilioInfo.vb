Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
    ''' <summary>Domicilio fiscal de la empresa; cada propiedad es la columna del mismo nombre del libro CompanyInfo.</summary>
    Public Class CLS_DomicilioInfo
        Public Property Calle As String = ""
        Public Property noExterior As String = ""
        Public Property noInterior As String = ""
        Public Property Colonia As String = ""
        Public Property Localidad As String = ""
        Public Property Referencia As String = ""
        Public Property Municipio As String = ""
        Public Property Estado As String = ""
        Public Property Pais As String = ""
        Public Property CodigoPostal As String = ""
    End Class
End Namespace

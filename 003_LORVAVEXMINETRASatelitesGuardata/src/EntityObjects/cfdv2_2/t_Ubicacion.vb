Imports System.Xml.Serialization

Namespace EntityObjects.cfdv2_2
    ''' <summary>
    ''' Not anonymous, so it is a named schema type shared by the issuer's DomicilioFiscal and the
    ''' receiver's Domicilio. Every field is text, so a codigoPostal with leading zeros keeps them.
    ''' </summary>
    <Serializable(), XmlType(Namespace:="http://www.sat.gob.mx/cfd/2")>
    Public Class t_Ubicacion

        <XmlAttribute()>
        Public Property calle As String
        <XmlAttribute()>
        Public Property noExterior As String
        <XmlAttribute()>
        Public Property colonia As String
        <XmlAttribute()>
        Public Property municipio As String
        <XmlAttribute()>
        Public Property estado As String
        <XmlAttribute()>
        Public Property pais As String
        <XmlAttribute()>
        Public Property codigoPostal As String

    End Class
End Namespace

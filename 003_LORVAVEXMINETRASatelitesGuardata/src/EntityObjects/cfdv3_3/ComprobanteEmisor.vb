Imports System.Xml.Serialization

Namespace EntityObjects.cfdv3_3
    <Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/3")>
    Public Class ComprobanteEmisor

        ''' <summary>
        ''' Holds no address: unlike the 3.2 issuer, no DomicilioFiscal element is mapped, so one
        ''' present in the XML is ignored.
        ''' </summary>
        <XmlAttribute()>
        Public Property Rfc As String
        <XmlAttribute()>
        Public Property Nombre As String

    End Class
End Namespace

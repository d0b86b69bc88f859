Imports System.Xml.Serialization

Namespace EntityObjects.cfdv2_2
    <Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/2")>
    Public Class ComprobanteReceptor

        ''' <summary>
        ''' Named Domicilio here but DomicilioFiscal on the issuer; each maps to the element that
        ''' matches its property name.
        ''' </summary>
        Public Property Domicilio As t_Ubicacion
        <XmlAttribute()>
        Public Property rfc As String
        <XmlAttribute()>
        Public Property nombre As String

    End Class
End Namespace

Imports System.Xml.Serialization

Namespace EntityObjects.cfdv3_2
    <Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/3")>
    Public Class ComprobanteEmisor

        ''' <summary>
        ''' Refers to the cfd/3 t_Ubicacion, which adds noInterior, localidad and referencia to the
        ''' cfd/2 address.
        ''' </summary>
        Public Property DomicilioFiscal As t_Ubicacion
        <XmlAttribute()>
        Public Property rfc As String
        <XmlAttribute()>
        Public Property nombre As String

    End Class
End Namespace

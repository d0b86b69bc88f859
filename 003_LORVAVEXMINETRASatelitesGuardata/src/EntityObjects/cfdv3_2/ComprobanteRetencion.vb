Imports System.Xml.Serialization

Namespace EntityObjects.cfdv3_2
    <Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/3")>
    Public Class ComprobanteRetencion

        <XmlAttribute()>
        Public Property impuesto As String
        ''' <summary>
        ''' Decimal attribute: an absent value reads as 0, and a non-numeric one throws during
        ''' deserialization.
        ''' </summary>
        <XmlAttribute()>
        Public Property importe As Decimal

    End Class
End Namespace

Imports System.Xml.Serialization

Namespace EntityObjects.cfdv2_2
    <Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/2")>
    Public Class ComprobanteTraslado

        <XmlAttribute()>
        Public Property impuesto As String
        ''' <summary>
        ''' tasa and importe are both decimals, so an absent attribute reads as 0 and cannot be told
        ''' apart from an explicit zero.
        ''' </summary>
        <XmlAttribute()>
        Public Property tasa As Decimal
        <XmlAttribute()>
        Public Property importe As Decimal

    End Class
End Namespace

Imports System.Xml
Imports System.Xml.Serialization

Namespace EntityObjects.cfdv3_3
    <Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/3")>
    Public Class ComprobanteComplemento

        ''' <summary>
        ''' Collects every child element as a raw XmlElement. The list starts empty, so adding nodes
        ''' needs no setup.
        ''' </summary>
        <XmlAnyElement()>
        Public Property Any As New List(Of XmlElement)

    End Class
End Namespace

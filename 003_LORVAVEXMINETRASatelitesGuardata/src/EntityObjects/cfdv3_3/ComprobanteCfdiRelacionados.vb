Imports System.Xml.Serialization

Namespace EntityObjects.cfdv3_3
    <Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/3")>
    Public Class ComprobanteCfdiRelacionados

        ''' <summary>
        ''' XmlElement on a list writes each item as a direct CfdiRelacionado child with no wrapper
        ''' element. The list starts empty.
        ''' </summary>
        <XmlElement("CfdiRelacionado")>
        Public Property CfdiRelacionado As New List(Of ComprobanteCfdiRelacionadosCfdiRelacionado)
        <XmlAttribute()>
        Public Property TipoRelacion As String

    End Class
End Namespace

Imports System.Xml.Serialization

Namespace EntityObjects.cfdv3_3
    <Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/3")>
    Public Class ComprobanteCfdiRelacionadosCfdiRelacionado

        ''' <summary>
        ''' Kept as text exactly as it appears in the XML; its format is not checked here.
        ''' </summary>
        <XmlAttribute()>
        Public Property UUID As String

    End Class
End Namespace

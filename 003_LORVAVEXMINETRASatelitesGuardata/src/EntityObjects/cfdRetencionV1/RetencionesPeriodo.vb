Imports System.Xml.Serialization

Namespace EntityObjects.cfdRetencionV1
    ''' <summary>
    ''' No properties, so period attributes found in the XML are dropped on read.
    ''' </summary>
    <Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/esquemas/retencionpago/1")>
    Public Class RetencionesPeriodo
    End Class
End Namespace

Imports System.Xml.Serialization

Namespace EntityObjects.cfdv3_3
    <Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/3")>
    Public Class ComprobanteImpuestos

        ''' <summary>
        ''' Both lists start empty, so serializing always writes the Retenciones and Traslados
        ''' wrappers, and they come out empty when nothing was added.
        ''' </summary>
        <XmlArrayItem("Retencion", IsNullable:=False)>
        Public Property Retenciones As New List(Of ComprobanteImpuestosRetencion)
        <XmlArrayItem("Traslado", IsNullable:=False)>
        Public Property Traslados As New List(Of ComprobanteImpuestosTraslado)
        <XmlAttribute()>
        Public Property TotalImpuestosRetenidos As Decimal

    End Class
End Namespace

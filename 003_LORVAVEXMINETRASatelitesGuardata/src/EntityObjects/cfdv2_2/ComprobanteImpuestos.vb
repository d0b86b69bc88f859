Imports System.Xml.Serialization

Namespace EntityObjects.cfdv2_2
    <Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/2")>
    Public Class ComprobanteImpuestos

        ''' <summary>
        ''' Read from a Retenciones wrapper with one Retencion child per item. Without the wrapper
        ''' the list stays Nothing, and the same holds for Traslados.
        ''' </summary>
        <XmlArrayItem("Retencion", IsNullable:=False)>
        Public Property Retenciones As List(Of ComprobanteRetencion)
        <XmlArrayItem("Traslado", IsNullable:=False)>
        Public Property Traslados As List(Of ComprobanteTraslado)

    End Class
End Namespace

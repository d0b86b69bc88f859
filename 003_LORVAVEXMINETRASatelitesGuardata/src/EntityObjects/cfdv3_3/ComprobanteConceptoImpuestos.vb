Imports System.Xml.Serialization

Namespace EntityObjects.cfdv3_3
    <Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/3")>
    Public Class ComprobanteConceptoImpuestos

        ''' <summary>
        ''' Each list sits inside its own wrapper element (Traslados, Retenciones) with one item
        ''' element per entry; a missing wrapper leaves that list Nothing.
        ''' </summary>
        <XmlArrayItem("Traslado", IsNullable:=False)>
        Public Property Traslados As List(Of ComprobanteConceptoImpuestosTraslado)
        <XmlArrayItem("Retencion", IsNullable:=False)>
        Public Property Retenciones As List(Of ComprobanteConceptoImpuestosRetencion)

    End Class
End Namespace

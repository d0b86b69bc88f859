Imports System.Xml.Serialization

Namespace EntityObjects.cfdv3_3
    <Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/3")>
    Public Class ComprobanteConceptoImpuestosRetencion

        <XmlAttribute()>
        Public Property Base As Decimal
        <XmlAttribute()>
        Public Property Impuesto As String
        <XmlAttribute()>
        Public Property TipoFactor As String
        ''' <summary>
        ''' TasaOCuota is read as given, and Importe is not recomputed from Base. Base 1000 with
        ''' TasaOCuota 0.100000 is not checked against an Importe of 100 here.
        ''' </summary>
        <XmlAttribute()>
        Public Property TasaOCuota As Decimal
        <XmlAttribute()>
        Public Property Importe As Decimal

    End Class
End Namespace

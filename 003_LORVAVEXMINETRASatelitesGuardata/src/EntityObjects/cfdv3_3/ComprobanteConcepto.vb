Imports System.Xml.Serialization

Namespace EntityObjects.cfdv3_3
    <Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/3")>
    Public Class ComprobanteConcepto

        <XmlAttribute()>
        Public Property ClaveProdServ As String
        <XmlAttribute()>
        Public Property NoIdentificacion As String
        ''' <summary>
        ''' Cantidad, ValorUnitario and Importe are stored as read; no step checks that 3 × 12.50
        ''' matches an Importe of 37.50.
        ''' </summary>
        <XmlAttribute()>
        Public Property Cantidad As Decimal
        <XmlAttribute()>
        Public Property ClaveUnidad As String
        <XmlAttribute()>
        Public Property Unidad As String
        <XmlAttribute()>
        Public Property Descripcion As String
        <XmlAttribute()>
        Public Property ValorUnitario As Decimal
        <XmlAttribute()>
        Public Property Importe As Decimal
        <XmlAttribute()>
        Public Property Descuento As Decimal
        ''' <summary>
        ''' Child element that stays Nothing when the concept has no Impuestos, unlike the
        ''' document-level Impuestos, which is created up front.
        ''' </summary>
        Public Property Impuestos As ComprobanteConceptoImpuestos

    End Class
End Namespace

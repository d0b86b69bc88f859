Imports System.Xml.Serialization

Namespace EntityObjects.cfdv3_2
    <Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/3")>
    Public Class ComprobanteConcepto

        ''' <summary>
        ''' cantidad, valorUnitario and importe are read as separate decimals. Nothing here checks
        ''' that importe equals cantidad times valorUnitario; for example, 2 × 10.50 is not compared
        ''' with 21.
        ''' </summary>
        <XmlAttribute()>
        Public Property cantidad As Decimal
        <XmlAttribute()>
        Public Property unidad As String
        <XmlAttribute()>
        Public Property noIdentificacion As String
        <XmlAttribute()>
        Public Property descripcion As String
        <XmlAttribute()>
        Public Property valorUnitario As Decimal
        <XmlAttribute()>
        Public Property importe As Decimal

    End Class
End Namespace

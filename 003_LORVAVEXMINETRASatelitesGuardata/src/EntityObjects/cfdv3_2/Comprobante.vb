Imports System.Xml.Serialization

Namespace EntityObjects.cfdv3_2
    ''' <summary>
    ''' Same root name as the 2.2 class but in the cfd/3 namespace, which the 3.3 class shares. The
    ''' root check alone therefore does not separate a 3.2 document from a 3.3 one; the version
    ''' markers below differ between them.
    ''' </summary>
    <Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/3"), XmlRoot(Namespace:="http://www.sat.gob.mx/cfd/3", IsNullable:=False)>
    Public Class Comprobante

        ' Markers of the version attribute, searched in the XML text.
        Public Const VersionCfd As String = "version=""3.2"""
        ''' <summary>
        ''' The two markers differ only in the quote character around 3.2. Because the text search
        ''' is exact, a document with spaces around the equals sign matches neither.
        ''' </summary>
        Public Const VersionCfdi As String = "version='3.2'"


        Public Property Emisor As ComprobanteEmisor
        Public Property Receptor As ComprobanteReceptor
        <XmlArrayItem("Concepto", IsNullable:=False)>
        Public Property Conceptos As List(Of ComprobanteConcepto)
        Public Property Impuestos As ComprobanteImpuestos
        ''' <summary>
        ''' Nothing when the document has no Complemento element, so check it before reading Any.
        ''' </summary>
        Public Property Complemento As ComprobanteComplemento
        <XmlAttribute()>
        Public Property serie As String
        <XmlAttribute()>
        Public Property folio As String
        <XmlAttribute()>
        Public Property fecha As Date
        <XmlAttribute()>
        Public Property formaDePago As String
        <XmlAttribute()>
        Public Property condicionesDePago As String
        <XmlAttribute()>
        Public Property subTotal As Decimal
        <XmlAttribute()>
        Public Property descuento As Decimal
        <XmlAttribute()>
        Public Property TipoCambio As String
        <XmlAttribute()>
        Public Property Moneda As String
        <XmlAttribute()>
        Public Property total As Decimal
        <XmlAttribute()>
        Public Property tipoDeComprobante As String
        <XmlAttribute()>
        Public Property metodoDePago As String
        <XmlAttribute()>
        Public Property LugarExpedicion As String
        ''' <summary>
        ''' Excluded from XML, so Deserialize never fills it; it only holds what code assigns after
        ''' loading.
        ''' </summary>
        <XmlIgnore()>
        Public Property CURP As String

        Private Shared _Serializer As XmlSerializer

        Private Shared ReadOnly Property Serializer As XmlSerializer
            Get
                If _Serializer Is Nothing Then _Serializer = New XmlSerializer(GetType(Comprobante))
                Return _Serializer
            End Get
        End Property

        ''' <summary>
        ''' Malformed XML or a root outside cfd/3 raises InvalidOperationException; missing
        ''' attributes keep their defaults, such as 0 for decimals.
        ''' </summary>
        Public Shared Function Deserialize(ByVal xml As String) As Comprobante
            Using reader As New System.IO.StringReader(xml)
                Return CType(Serializer.Deserialize(reader), Comprobante)
            End Using
        End Function

        Public Shared Function LoadFromFile(ByVal fileName As String) As Comprobante
            Return Deserialize(System.IO.File.ReadAllText(fileName))
        End Function

    End Class
End Namespace

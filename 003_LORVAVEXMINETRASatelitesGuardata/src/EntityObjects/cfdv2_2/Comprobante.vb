Imports System.Xml.Serialization

Namespace EntityObjects.cfdv2_2
    ''' <summary>
    ''' The XmlRoot namespace must match the document's root. Deserialize rejects a root Comprobante
    ''' in any other namespace, such as cfd/3, with an InvalidOperationException.
    ''' </summary>
    <Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/2"), XmlRoot(Namespace:="http://www.sat.gob.mx/cfd/2", IsNullable:=False)>
    Public Class Comprobante

        Public Property Emisor As ComprobanteEmisor
        Public Property Receptor As ComprobanteReceptor
        Public Property Impuestos As ComprobanteImpuestos
        <XmlAttribute()>
        Public Property serie As String
        <XmlAttribute()>
        Public Property folio As String
        ''' <summary>
        ''' XmlSerializer reads a Date attribute as xs:dateTime, so a fecha in any other form makes
        ''' deserialization throw.
        ''' </summary>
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

        Private Shared _Serializer As XmlSerializer

        ''' <summary>
        ''' Built on first use and then reused, because constructing an XmlSerializer for a type is
        ''' costly.
        ''' </summary>
        Private Shared ReadOnly Property Serializer As XmlSerializer
            Get
                If _Serializer Is Nothing Then _Serializer = New XmlSerializer(GetType(Comprobante))
                Return _Serializer
            End Get
        End Property

        ''' <summary>
        ''' Parses an in-memory XML string. Malformed text or a wrong root raises
        ''' InvalidOperationException, and attributes missing from the text keep their defaults:
        ''' Nothing for strings and 0 for decimals.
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

Imports System.Xml.Serialization

Namespace EntityObjects.cfdv3_3
    <Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/3"), XmlRoot(Namespace:="http://www.sat.gob.mx/cfd/3", IsNullable:=False)>
    Public Class Comprobante

        ' Markers of the Version attribute, searched in the XML text.
        Public Const VersionCfd As String = "Version=""3.3"""
        ''' <summary>
        ''' The attribute is capitalised Version in 3.3, so an exact, case-sensitive search for
        ''' these markers never matches the lowercase version attribute of a 3.2 document.
        ''' </summary>
        Public Const VersionCfdi As String = "Version='3.3'"


        ''' <summary>
        ''' Created along with the object, so it is not Nothing even when the XML has no
        ''' CfdiRelacionados element. On serializing, this non-null instance is written as a
        ''' CfdiRelacionados element even when it holds no items.
        ''' </summary>
        Public Property CfdiRelacionados As New ComprobanteCfdiRelacionados
        Public Property Emisor As ComprobanteEmisor
        Public Property Receptor As ComprobanteReceptor
        <XmlArrayItem("Concepto", IsNullable:=False)>
        Public Property Conceptos As List(Of ComprobanteConcepto)
        ''' <summary>
        ''' Impuestos and Complemento also start as empty instances, so code can add taxes or
        ''' complement nodes without creating them first.
        ''' </summary>
        Public Property Impuestos As New ComprobanteImpuestos
        Public Property Complemento As New ComprobanteComplemento
        <XmlAttribute()>
        Public Property Serie As String
        <XmlAttribute()>
        Public Property Folio As String
        <XmlAttribute()>
        Public Property Fecha As Date
        <XmlAttribute()>
        Public Property FormaPago As String
        <XmlAttribute()>
        Public Property CondicionesDePago As String
        <XmlAttribute()>
        Public Property SubTotal As Decimal
        ''' <summary>
        ''' Decimals are always written when serializing, so an unset Descuento or Total appears as
        ''' 0 rather than being left out.
        ''' </summary>
        <XmlAttribute()>
        Public Property Descuento As Decimal
        <XmlAttribute()>
        Public Property Moneda As String
        ''' <summary>
        ''' Decimal here, unlike the String in 3.2, so a missing TipoCambio reads as 0 and a
        ''' non-numeric one makes deserialization throw.
        ''' </summary>
        <XmlAttribute()>
        Public Property TipoCambio As Decimal
        <XmlAttribute()>
        Public Property Total As Decimal
        <XmlAttribute()>
        Public Property TipoDeComprobante As String
        <XmlAttribute()>
        Public Property MetodoPago As String
        <XmlAttribute()>
        Public Property LugarExpedicion As String
        <XmlAttribute()>
        Public Property Confirmacion As String
        ''' <summary>
        ''' Not part of the XML; only code assigns it.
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

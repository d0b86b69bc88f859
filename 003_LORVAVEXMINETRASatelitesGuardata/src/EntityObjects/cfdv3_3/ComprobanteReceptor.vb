Imports System.Xml.Serialization

Namespace EntityObjects.cfdv3_3
    <Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/3")>
    Public Class ComprobanteReceptor

        <XmlAttribute()>
        Public Property Rfc As String
        <XmlAttribute()>
        Public Property Nombre As String
        <XmlAttribute()>
        Public Property ResidenciaFiscal As String
        <XmlAttribute()>
        Public Property NumRegIdTrib As String
        ''' <summary>
        ''' UsoCFDI, ResidenciaFiscal and NumRegIdTrib are plain text read as given. Absent
        ''' attributes leave Nothing, and Nothing values are left out when writing.
        ''' </summary>
        <XmlAttribute()>
        Public Property UsoCFDI As String
        ''' <summary>
        ''' Excluded from the XML; only code sets it.
        ''' </summary>
        <XmlIgnore()>
        Public Property NumCliente As String
        <XmlIgnore()>
        Public Property Email As String

    End Class
End Namespace

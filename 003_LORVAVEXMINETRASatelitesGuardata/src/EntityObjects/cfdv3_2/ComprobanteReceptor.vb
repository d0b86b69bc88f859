Imports System.Xml.Serialization

Namespace EntityObjects.cfdv3_2
    <Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/3")>
    Public Class ComprobanteReceptor

        Public Property Domicilio As t_Ubicacion
        <XmlAttribute()>
        Public Property rfc As String
        <XmlAttribute()>
        Public Property nombre As String
        ''' <summary>
        ''' XmlSerializer ignores NumCliente and Email, so they never come from or go into the XML
        ''' and are set only by code.
        ''' </summary>
        <XmlIgnore()>
        Public Property NumCliente As String
        <XmlIgnore()>
        Public Property Email As String

    End Class
End Namespace

' Carries three settings that XmlSerializer reads and writes as attributes of this element. Each
' AttributeName matches its property name, so renaming an attribute changes the XML format.
Imports System.Xml.Serialization

Namespace EntityObjects.DIOT
Public Class General
    <XmlAttributeAttribute(AttributeName:="OriginCFDI")>
    Public Property OriginCFDI As String

    <XmlAttributeAttribute(AttributeName:="OriginCuentas")>
    Public Property OriginCuentas As String

    <XmlAttributeAttribute(AttributeName:="useContaNET")>
    Public Property useContaNET As Boolean
End Class
End Namespace

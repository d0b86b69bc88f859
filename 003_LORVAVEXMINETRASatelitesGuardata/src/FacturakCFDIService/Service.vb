Imports System.Configuration
Imports System.Web.Services
Imports System.Web.Services.Description
Imports System.Web.Services.Protocols

Namespace FacturakCFDIService
    ''' <summary>Cliente ASMX del servicio de CFDI de Facturak; la dirección es el appSetting FacturakCFDIService (sin él, el servicio en esta máquina).</summary>
    <WebServiceBinding(Name:="ServiceSoap", [Namespace]:="http://tempuri.org/")>
    Public Class Service
        Inherits SoapHttpClientProtocol

        ''' <summary>
        ''' If returns the default address only when the appSetting is absent; an empty setting is
        ''' kept and becomes the Url.
        ''' </summary>
        Public Sub New()
            Me.Url = If(ConfigurationManager.AppSettings("FacturakCFDIService"), "http://127.0.0.1:8098/Service.asmx")
        End Sub

        <SoapDocumentMethod("http://tempuri.org/HelloWorld", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function HelloWorld() As String
            ' Invoke returns the response values as an array, and its first item is the method's
            ' return value.
            Return CStr(Me.Invoke("HelloWorld", New Object() {})(0))
        End Function

        ''' <summary>
        ''' With the wrapped literal style, parameter names become the request element names, so
        ''' renaming EmisorRFC or UUID changes the message the server receives. Server faults
        ''' surface as a SoapException.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/CancelaCFDI", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function CancelaCFDI(ByVal EmisorRFC As String, ByVal UUID As String) As Boolean
            Return CBool(Me.Invoke("CancelaCFDI", New Object() {EmisorRFC, UUID})(0))
        End Function

        ''' <summary>
        ''' Same call shape as the others; the result string is returned unparsed.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/GetPACByCFDI", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function GetPACByCFDI(ByVal EmisorRFC As String) As String
            Return CStr(Me.Invoke("GetPACByCFDI", New Object() {EmisorRFC})(0))
        End Function
    End Class
End Namespace

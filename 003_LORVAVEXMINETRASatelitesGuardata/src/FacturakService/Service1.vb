Imports System.Configuration
Imports System.Web.Services
Imports System.Web.Services.Description
Imports System.Web.Services.Protocols

Namespace FacturakService
    ''' <summary>
    ''' Only one member, so the value sent for ImportStatusCFD is always the element text Ninguno.
    ''' </summary>
    Public Enum eImportStatusCFD
        Ninguno = 0
    End Enum

    ''' <summary>Cliente ASMX del servicio Facturak; la dirección es el appSetting FacturakService (sin él, el servicio en esta máquina).</summary>
    <WebServiceBinding(Name:="Service1Soap", [Namespace]:="http://tempuri.org/")>
    Public Class Service1
        Inherits SoapHttpClientProtocol

        ''' <summary>
        ''' Uses the appSetting read here when present, and otherwise port 8096 on this machine; an
        ''' empty setting is taken as the Url. Calls wait up to the default Timeout of 100 seconds,
        ''' and transport failures raise WebException.
        ''' </summary>
        Public Sub New()
            Me.Url = If(ConfigurationManager.AppSettings("FacturakService"), "http://127.0.0.1:8096/Service1.asmx")
        End Sub

        ''' <summary>
        ''' Invoke's result array holds the return value at index 0, and CStr passes it on as a
        ''' string.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/HelloWorld", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function HelloWorld() As String
            Return CStr(Me.Invoke("HelloWorld", New Object() {})(0))
        End Function

        ''' <summary>
        ''' The DataTable travels inside the SOAP body together with its schema. The serializer
        ''' refuses a DataTable whose TableName is empty, and the enum is sent as its member name.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/ValidateSATRequirementsWebService", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function ValidateSATRequirementsWebService(ByVal eCFDDirection As EntityObjects.CLS_ComprobanteInfo.eCFDDirection, ByVal sProcessedDirectory As String, ByVal ImportStatusCFD As eImportStatusCFD, ByVal dtCFDIn As DataTable) As DataTable
            Return CType(Me.Invoke("ValidateSATRequirementsWebService", New Object() {eCFDDirection, sProcessedDirectory, ImportStatusCFD, dtCFDIn})(0), DataTable)
        End Function

        ''' <summary>
        ''' Takes the same arguments, in the same order, as ValidateSATRequirementsWebService. The
        ''' object array must follow the parameter order, because Invoke maps the values to the
        ''' parameter list by position.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/ValidateSATRequirementsDetallado", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function ValidateSATRequirementsDetallado(ByVal eCFDDirection As EntityObjects.CLS_ComprobanteInfo.eCFDDirection, ByVal sProcessedDirectory As String, ByVal ImportStatusCFD As eImportStatusCFD, ByVal dtCFDIn As DataTable) As DataTable
            Return CType(Me.Invoke("ValidateSATRequirementsDetallado", New Object() {eCFDDirection, sProcessedDirectory, ImportStatusCFD, dtCFDIn})(0), DataTable)
        End Function

        ''' <summary>
        ''' The three values become ProgramSec, IdSec and RFC elements named after the parameters,
        ''' so renaming a parameter changes the request.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/ExistRequest", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function ExistRequest(ByVal ProgramSec As String, ByVal IdSec As Integer, ByVal RFC As String) As Boolean
            Return CBool(Me.Invoke("ExistRequest", New Object() {ProgramSec, IdSec, RFC})(0))
        End Function

        ''' <summary>
        ''' The file bytes are sent as base64 in the body, which grows them by a third: a
        ''' 300,000-byte file becomes 400,000 characters, all held in memory during the call.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/UploadRPTFile", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function UploadRPTFile(ByVal serialKey As String, ByVal ProjectId As Integer, ByVal RFC As String, ByVal fileName As String, ByVal eMail As String, ByVal comment As String, ByVal file As Byte(), ByVal ProgramSec As String, ByVal IdSec As Integer) As Integer
            Return CInt(Me.Invoke("UploadRPTFile", New Object() {serialKey, ProjectId, RFC, fileName, eMail, comment, file, ProgramSec, IdSec})(0))
        End Function

        ''' <summary>
        ''' Returns the server's integer as it is; its meaning is not decoded here.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/GetStatusForRequest", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function GetStatusForRequest(ByVal idRequest As Integer) As Integer
            Return CInt(Me.Invoke("GetStatusForRequest", New Object() {idRequest})(0))
        End Function

        ''' <summary>
        ''' No cast is applied, so callers receive whatever object the response deserializes to.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/GetReportInfo", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function GetReportInfo(ByVal idRequest As Integer) As Object
            Return Me.Invoke("GetReportInfo", New Object() {idRequest})(0)
        End Function

        ''' <summary>
        ''' All five values are sent as strings, so serie and folio keep any leading zeros.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/FoliosIsValid", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function FoliosIsValid(ByVal emisorRFC As String, ByVal numAprobac As String, ByVal anioAprobac As String, ByVal serie As String, ByVal folio As String) As String
            Return CStr(Me.Invoke("FoliosIsValid", New Object() {emisorRFC, numAprobac, anioAprobac, serie, folio})(0))
        End Function

        ''' <summary>
        ''' fechaEmisionCFD is sent as xs:dateTime, with its time part and, for local values, the
        ''' UTC offset.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/CertificateIsValid", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function CertificateIsValid(ByVal emisorRFC As String, ByVal numCertificado As String, ByVal fechaEmisionCFD As DateTime) As String
            Return CStr(Me.Invoke("CertificateIsValid", New Object() {emisorRFC, numCertificado, fechaEmisionCFD})(0))
        End Function

        ''' <summary>
        ''' Both dates are sent as xs:dateTime. The result is cast straight to DataTable, so any
        ''' other response type throws InvalidCastException.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/GetCFDIsXFechas", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function GetCFDIsXFechas(ByVal EmisorRFC As String, ByVal FechaInicio As DateTime, ByVal FechaFin As DateTime) As DataTable
            Return CType(Me.Invoke("GetCFDIsXFechas", New Object() {EmisorRFC, FechaInicio, FechaFin})(0), DataTable)
        End Function
    End Class
End Namespace

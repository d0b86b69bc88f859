Imports System.Configuration
Imports System.ServiceModel

Namespace ConsultaCFDI
    <ServiceContract([Namespace]:="http://tempuri.org/", ConfigurationName:="ConsultaCFDI.IConsultaCFDIService")>
    Public Interface IConsultaCFDIService
        ''' <summary>
        ''' The Action and ReplyAction strings are the SOAP action headers the service matches, so
        ''' they must stay equal to the service's own contract.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IConsultaCFDIService/Consulta", ReplyAction:="http://tempuri.org/IConsultaCFDIService/ConsultaResponse")>
        Function Consulta(ByVal expresionImpresa As String) As Global.Facturak.ConsultaCFDI.Acuse
    End Interface

    ''' <summary>Cliente del servicio de consulta de CFDI; la dirección es el appSetting ConsultaCFDIService (sin él, el servicio en esta máquina).</summary>
    Partial Public Class ConsultaCFDIServiceClient
        Inherits ClientBase(Of IConsultaCFDIService)
        Implements IConsultaCFDIService

        ''' <summary>
        ''' The appSetting is read once, when the class is first used; an empty setting is kept, and
        ''' only a missing one falls back to the local address.
        ''' </summary>
        Public Shared Property Url As String = If(ConfigurationManager.AppSettings("ConsultaCFDIService"), "http://127.0.0.1:8095/ConsultaCFDIService.svc")

        Public Sub New()
            ' Url is read here, so changing it affects only clients created afterwards.
            MyBase.New(New BasicHttpBinding(), New EndpointAddress(Url))
        End Sub

        Public Function Consulta(ByVal expresionImpresa As String) As Global.Facturak.ConsultaCFDI.Acuse Implements IConsultaCFDIService.Consulta
            Return MyBase.Channel.Consulta(expresionImpresa)
        End Function
    End Class
End Namespace

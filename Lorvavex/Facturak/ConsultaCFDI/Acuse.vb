Imports System.Runtime.Serialization

Namespace Facturak.ConsultaCFDI
    ''' <summary>Acuse del servicio de consulta de CFDI del SAT (contrato de datos de su WSDL); sólo el estado del comprobante.</summary>
    <DataContract(Name:="Acuse", [Namespace]:="http://schemas.datacontract.org/2004/07/Sat.Cfdi.Negocio.ConsultaCfdi.Servicio")>
    Public Class Acuse
        <DataMember> Public Property Estado As String
    End Class
End Namespace

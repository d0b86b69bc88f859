Imports System.Configuration

Namespace FacturakMxService
    ''' <summary>Cliente ASMX del segundo servidor Facturak (los mismos métodos); la dirección es el appSetting FacturakMxService (sin él, esta máquina).</summary>
    Public Class Service1
        Inherits FacturakService.Service1

        Public Sub New()
            Me.Url = If(ConfigurationManager.AppSettings("FacturakMxService"), "http://127.0.0.1:8097/Service1.asmx")
        End Sub
    End Class
End Namespace

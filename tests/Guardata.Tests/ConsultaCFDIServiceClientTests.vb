Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.ConsultaCFDI

''' <summary>The CFDI query client against a loopback service that answers as the SAT's does.</summary>
Public Class ConsultaCFDIServiceClientTests
    <Fact>
    Public Sub Consulta_SendsTheExpressionAndReadsTheState()
        Dim oListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        oListener.Start()
        Dim iPort As Integer = CType(oListener.LocalEndpoint, Net.IPEndPoint).Port
        oListener.Stop()
        Dim oHttp As New Net.HttpListener
        oHttp.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", iPort))
        oHttp.Start()
        Dim sPeticion As String = Nothing
        Dim oServicio = Threading.Tasks.Task.Run(Sub()
                                                     Dim oContexto = oHttp.GetContext()
                                                     sPeticion = New IO.StreamReader(oContexto.Request.InputStream).ReadToEnd()
                                                     Dim aRespuesta As Byte() = Text.Encoding.UTF8.GetBytes("<s:Envelope xmlns:s=""http://schemas.xmlsoap.org/soap/envelope/""><s:Body><ConsultaResponse xmlns=""http://tempuri.org/""><ConsultaResult xmlns:a=""http://schemas.datacontract.org/2004/07/Sat.Cfdi.Negocio.ConsultaCfdi.Servicio""><a:Estado>Vigente</a:Estado></ConsultaResult></ConsultaResponse></s:Body></s:Envelope>")
                                                     oContexto.Response.ContentType = "text/xml; charset=utf-8"
                                                     oContexto.Response.OutputStream.Write(aRespuesta, 0, aRespuesta.Length)
                                                     oContexto.Response.Close()
                                                 End Sub)
        ConsultaCFDIServiceClient.Url = String.Format("http://127.0.0.1:{0}/ConsultaCFDIService.svc", iPort)
        Using oCliente As New ConsultaCFDIServiceClient
            Assert.Equal("Vigente", oCliente.Consulta("?re=EMI010101AAA&rr=REC010101AAA&tt=0000000010.000000&id=X").Estado)
        End Using
        oServicio.Wait()
        oHttp.Stop()
        Assert.Contains("<expresionImpresa>?re=EMI010101AAA&amp;rr=REC010101AAA&amp;tt=0000000010.000000&amp;id=X</expresionImpresa>", sPeticion)
    End Sub
End Class

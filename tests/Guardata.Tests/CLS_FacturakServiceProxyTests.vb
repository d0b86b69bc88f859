Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer

''' <summary>The choice of the Facturak host: the first (this machine's port 8096, not listening) fails, the second (8097) answers, and the calls go there.</summary>
Public Class CLS_FacturakServiceProxyTests
    Implements IClassFixture(Of SqlServerFixture)

    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub FacturakServiceActive_FallsBackToSecondHost_AndCallsGoThere()
        Using oHost As New Net.HttpListener
            oHost.Prefixes.Add("http://127.0.0.1:8097/")
            oHost.Start()
            ' The background task serves exactly two requests: one from the proxy's host probe and
            ' one from ExistRequest.
            Dim oSirve = Threading.Tasks.Task.Run(Sub()
                                                      For i As Integer = 1 To 2
                                                          Dim oCtx = oHost.GetContext()
                                                          Dim sMetodo As String = oCtx.Request.Headers("SOAPAction").Trim(""""c).Replace("http://tempuri.org/", "")
                                                          ' HelloWorld gets the text Hola, and any other
                                                          ' method gets true.
                                                          Dim sValor As String = If(sMetodo = "HelloWorld", "Hola", "true")
                                                          ' The reply wraps the value as {0}Result inside
                                                          ' {0}Response. For ExistRequest, the proxy reads
                                                          ' true from ExistRequestResult.
                                                          Dim bRespuesta = Text.Encoding.UTF8.GetBytes(String.Format("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><{0}Response xmlns=""http://tempuri.org/""><{0}Result>{1}</{0}Result></{0}Response></soap:Body></soap:Envelope>", sMetodo, sValor))
                                                          oCtx.Response.ContentType = "text/xml; charset=utf-8"
                                                          oCtx.Response.OutputStream.Write(bRespuesta, 0, bRespuesta.Length)
                                                          oCtx.Response.Close()
                                                      Next
                                                  End Sub)
            Dim oProxy As New CLS_FacturakServiceProxy
            Assert.Equal(CLS_FacturakServiceProxy.eActiveService.Facturak_Mx, oProxy.FacturakServiceActive())
            Assert.True(oProxy.ExistRequest("P1", 3, "AAA010101AAA"))
            ' If the proxy made fewer than two calls, GetContext would keep blocking and Wait
            ' would return False after 10 seconds.
            Assert.True(oSirve.Wait(10000))
        End Using
    End Sub
End Class

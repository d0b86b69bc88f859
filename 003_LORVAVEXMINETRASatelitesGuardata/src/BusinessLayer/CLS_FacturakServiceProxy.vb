Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports System.Web.Services
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports System.IO

Namespace BusinessLayer
	''' <summary>
	''' Wraps two ASMX hosts that expose the same methods. Most calls go to the host chosen in
	''' ActiveService. GetCFDIsXFechas always uses the first host, and the CFDI methods use their
	''' own service.
	''' </summary>
	Public Class CLS_FacturakServiceProxy


		''' <summary>
		''' Stays Nothing when no connection string is configured. Every proxy block checks for
		''' that, so calls then go out without a proxy.
		''' </summary>
		Private _clientConfig As CLS_EstuderConfigurationInfo

		'bandera privada para elegir cual servicio web esta activo
		Private _serviceActive As eActiveService

		''' <summary>
		''' Ninguno is the default value, so a new instance has no active host until
		''' FacturakServiceActive or the ActiveService setter picks one.
		''' </summary>
		Public Enum eActiveService
			Ninguno
			Facturak_Com_Mx
			Facturak_Mx
		End Enum

		Public Sub New()
			Dim _objProxy As LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_ClientConfiguration = New CoreFoundation.Estuder.BusinessLayer.CLS_ClientConfiguration()
			' GetConfig is only reached when a connection string exists, so missing configuration
			' never throws here.
			If Not String.IsNullOrEmpty(_objProxy.ConnectionString) Then
				_clientConfig = _objProxy.GetConfig()
			End If
		End Sub

		''' <summary>
		''' Bandera que identifica el WS que usará para conectarse
		''' </summary>
		Public Property ActiveService As eActiveService
			Get
				Return _serviceActive
			End Get
			Set(value As eActiveService)
				_serviceActive = value
			End Set
		End Property

		''' <summary>
		''' Saluda en general
		''' </summary>
		''' <returns></returns>
		Public Function HelloWorld() As String
			' Probe that does not touch ActiveService and applies no proxy settings. It returns
			' String.Empty when both hosts fail.
			Dim result As String = String.Empty
			Try
				'Se identifica que servidor de Facturak esta en servicio
				Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakService.Service1
					result = ws.HelloWorld()
					' Returning from inside Using still disposes the client, and the second host
					' is never tried once the first answers.
					Return result
				End Using
			Catch

			End Try

			' Reached only if the first host threw. Its failure is swallowed so the second host
			' still gets a chance.
			Try
				Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakMxService.Service1
					result = ws.HelloWorld()
				End Using
			Catch

			End Try

			Return result
		End Function

		''' <summary>
		''' Valida cual de los servicios esta activo
		''' </summary>
		''' <returns></returns>
		Public Function FacturakServiceActive() As eActiveService

			' The first host is preferred. An exception or an empty HelloWorld reply counts as
			' "not up" and moves on to the second host.
			Try
				'Se identifica que servidor de Facturak esta en servicio
				Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakService.Service1
					' The proxy must be set before the first call. Otherwise the probe goes out
					' directly and can fail where the real calls would pass.
					If _clientConfig IsNot Nothing AndAlso _clientConfig.IsProxy Then
						Dim credentials = New System.Net.NetworkCredential(_clientConfig.ProxyLogin, _clientConfig.ProxyPass)
						Dim wProxy = New System.Net.WebProxy(_clientConfig.ProxyServer)

						wProxy.Credentials = credentials
						ws.Proxy = wProxy
					End If

					If Not String.IsNullOrEmpty(ws.HelloWorld()) Then
						ActiveService = eActiveService.Facturak_Com_Mx
						Return ActiveService
					End If

				End Using
			Catch

			End Try

			' If this host also fails, the function ends without a Return and yields Ninguno.
			' ActiveService is left with whatever value it already had.
			Try
				Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakMxService.Service1

					If _clientConfig IsNot Nothing AndAlso _clientConfig.IsProxy Then
						Dim credentials = New System.Net.NetworkCredential(_clientConfig.ProxyLogin, _clientConfig.ProxyPass)
						Dim wProxy = New System.Net.WebProxy(_clientConfig.ProxyServer)
						wProxy.Credentials = credentials
						ws.Proxy = wProxy
					End If

					If Not String.IsNullOrEmpty(ws.HelloWorld()) Then
						ActiveService = eActiveService.Facturak_Mx
						Return ActiveService
					End If
				End Using
			Catch

			End Try

		End Function

		''' <summary>
		''' Web method que realiza la validación de acuerdo a los requerimientos establecidos por el
		''' SAT para cada uno de los comprobantes que existen en el directorio que se pasa como
		''' argumento. Esta función acepta comprobantes a partir de la versión 2.0
		''' </summary>
		''' <param name="eCFDDirection">Dirección del comprobante</param>
		''' <param name="sProcessedDirectory">Directorio que contiene los comprobantes a evaluar</param>
		''' <param name="ImportStatusCFD">Estatus que se afecta en la validación del CFD</param>
		''' <param name="dtCFDIn">Conjunto de RFC que son aceptados en la ejecución de su validación</param>
		''' <returns>Regresa en un DataTable los comprobantes que fueron novalidos</returns>
		Public Function ValidateSATRequirementsWebService(ByVal eCFDDirection As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_ComprobanteInfo.eCFDDirection, ByVal sProcessedDirectory As String, ByVal ImportStatusCFD As FacturakService.eImportStatusCFD, ByVal dtCFDIn As DataTable) As DataTable
			Dim result As DataTable = Nothing
			Try
				' With ActiveService still Ninguno, no case matches. No call is made and Nothing
				' is returned, so FacturakServiceActive must run first.
				Select Case ActiveService
					Case CLS_FacturakServiceProxy.eActiveService.Facturak_Com_Mx
						Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakService.Service1
							If _clientConfig IsNot Nothing AndAlso _clientConfig.IsProxy Then
								Dim credentials = New System.Net.NetworkCredential(_clientConfig.ProxyLogin, _clientConfig.ProxyPass)
								Dim wProxy = New System.Net.WebProxy(_clientConfig.ProxyServer)
								wProxy.Credentials = credentials
								ws.Proxy = wProxy
							End If
							result = ws.ValidateSATRequirementsWebService(eCFDDirection, sProcessedDirectory, ImportStatusCFD, dtCFDIn)
						End Using
					Case CLS_FacturakServiceProxy.eActiveService.Facturak_Mx
						Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakMxService.Service1

							If _clientConfig IsNot Nothing AndAlso _clientConfig.IsProxy Then
								Dim credentials = New System.Net.NetworkCredential(_clientConfig.ProxyLogin, _clientConfig.ProxyPass)
								Dim wProxy = New System.Net.WebProxy(_clientConfig.ProxyServer)
								wProxy.Credentials = credentials
								ws.Proxy = wProxy
							End If

							result = ws.ValidateSATRequirementsWebService(eCFDDirection, sProcessedDirectory, ImportStatusCFD, dtCFDIn)
						End Using
				End Select

			Catch ex As Exception
				Dim sMensaje As String
				sMensaje = String.Format("Error generado mientras se llevaba a cabo la ejecución del method {0}", ex.Message)
				Console.WriteLine(sMensaje)
				' Callers receive a plain Exception that carries only the original message text.
				' The original exception type is not passed on.
				Throw New Exception(sMensaje)
			End Try
			Return result
		End Function

		''' <summary>
		''' Web method que realiza la validación de acuerdo a los requerimientos establecidos por el
		''' SAT para cada uno de los comprobantes que existen en el directorio que se pasa como
		''' argumento. Esta función selecciona un conjunto de atributos que deben ser coincidentes con
		''' aquellos que se recuperaron del portal del SAT
		''' </summary>
		''' <param name="eCFDDirection">Dirección del comprobante</param>
		''' <param name="sProcessedDirectory">Directorio que contiene los comprobantes a evaluar</param>
		''' <param name="ImportStatusCFD">Estatus que se afecta en la validación del CFD</param>
		''' <param name="dtCFDIn">Conjunto de RFC que son aceptados en la ejecución de su validación</param>
		''' <returns>Regresa en un DataTable los comprobantes que fueron novalidos</returns>
		Public Function ValidateSATRequirementsDetallado(ByVal eCFDDirection As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_ComprobanteInfo.eCFDDirection, ByVal sProcessedDirectory As String, ByVal ImportStatusCFD As FacturakService.eImportStatusCFD, ByVal dtCFDIn As DataTable) As DataTable
			Dim result As DataTable = Nothing
			Try
				' Same routing rules as ValidateSATRequirementsWebService. Ninguno makes no call
				' and returns Nothing.
				Select Case ActiveService
					Case CLS_FacturakServiceProxy.eActiveService.Facturak_Com_Mx
						Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakService.Service1
							If _clientConfig IsNot Nothing AndAlso _clientConfig.IsProxy Then
								Dim credentials = New System.Net.NetworkCredential(_clientConfig.ProxyLogin, _clientConfig.ProxyPass)
								Dim wProxy = New System.Net.WebProxy(_clientConfig.ProxyServer)
								wProxy.Credentials = credentials
								ws.Proxy = wProxy
							End If
							result = ws.ValidateSATRequirementsDetallado(eCFDDirection, sProcessedDirectory, ImportStatusCFD, dtCFDIn)
						End Using
					Case CLS_FacturakServiceProxy.eActiveService.Facturak_Mx
						Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakMxService.Service1
							If _clientConfig IsNot Nothing AndAlso _clientConfig.IsProxy Then
								Dim credentials = New System.Net.NetworkCredential(_clientConfig.ProxyLogin, _clientConfig.ProxyPass)
								Dim wProxy = New System.Net.WebProxy(_clientConfig.ProxyServer)
								wProxy.Credentials = credentials
								ws.Proxy = wProxy
							End If
							result = ws.ValidateSATRequirementsDetallado(eCFDDirection, sProcessedDirectory, ImportStatusCFD, dtCFDIn)
						End Using
				End Select

			Catch ex As Exception
				Dim sMensaje As String
				sMensaje = String.Format("Error generado mientras se llevaba a cabo la ejecución del method {0}", ex.Message)
				Console.WriteLine(sMensaje)
				Throw New Exception(sMensaje)
			End Try
			Return result
		End Function

#Region " Métodos de llamada a funciones diversas "

		''' <summary>
		''' Determina si la solicitud de un Informe asíncrono ya se ha realizado, si no existe la solicutid devolverá FALSE
		''' </summary>
		''' <param name="ProgramSec">Secuencia que identifica el programa asociado a la eejcución del informe</param>
		''' <param name="IdSec">Secuencial que identifica en la operación del sistema Estuder a la elección del servidor Facturak que dará el servicio</param>
		''' <param name="RFC">REgistro Federal del Contribuyente</param>
		''' <returns></returns>
		Public Function ExistRequest(ProgramSec As String, IdSec As Integer, RFC As String) As Boolean
			Dim result As Boolean
			Try
				' No proxy is applied here, even when the configuration has IsProxy set. With
				' Ninguno the result stays False, which reads the same as "request does not
				' exist".
				Select Case ActiveService
					Case eActiveService.Facturak_Com_Mx
						Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakService.Service1
							result = ws.ExistRequest(ProgramSec, IdSec, RFC)
						End Using
					Case eActiveService.Facturak_Mx
						Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakMxService.Service1
							result = ws.ExistRequest(ProgramSec, IdSec, RFC)
						End Using
				End Select
			Catch ex As Exception
				Dim sMensaje As String
				sMensaje = String.Format("Error generado mientras se llevaba a cabo la ejecución del method {0}", ex.Message)
				Console.WriteLine(sMensaje)
				Throw New Exception(sMensaje)
			End Try

			Return result
		End Function

        '''' <summary>
        '''' Carga un archivo .Rpt para ser procesado en el motor de reportes Facturak
        '''' </summary>
        '''' <param name="ProjectId">Identificador único para el proyecto de reporte conocido por Facturak</param>
        '''' <param name="fileName">Nombre del fichro .rpt</param>
        '''' <param name="eMail">Correo electrónico al que se le notificará cuando el reporte esté disponible para su descarga</param>
        '''' <param name="comment">Cuerpo del mensaje para ser enviado al correo electrónico señalado</param>
        '''' <param name="file">El archivo se sube a través de TIPO: BYTE[]</param>
        '''' <returns></returns>
        Public Function UploadRPTFile(ByVal serialKey As String, ByVal ProjectId As String, ByVal RFC As String, ByVal fileName As String, ByVal eMail As String, ByVal comment As String, ByVal file As Byte(), ByVal ProgramSec As String, ByVal IdSec As String) As Integer
			Dim result As Integer
			Try
				' With Ninguno the result stays 0 and nothing is uploaded.
				Select Case ActiveService
					Case eActiveService.Facturak_Com_Mx
						Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakService.Service1
							' ProjectId and IdSec arrive as text and are converted with CInt
							' before the call. A non-numeric value throws and is rethrown from the
							' catch below. Decimal text is rounded to even, so "2.5" becomes 2 and
							' "3.5" becomes 4.
							result = ws.UploadRPTFile(serialKey, CInt(ProjectId), RFC, fileName, eMail, comment, file, ProgramSec, CInt(IdSec))
						End Using
					Case eActiveService.Facturak_Mx
						Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakMxService.Service1
							result = ws.UploadRPTFile(serialKey, CInt(ProjectId), RFC, fileName, eMail, comment, file, ProgramSec, CInt(IdSec))
						End Using
				End Select
			Catch ex As Exception
				Dim sMensaje As String
				sMensaje = String.Format("Error generado mientras se llevaba a cabo la ejecución del method {0}", ex.Message)
				Console.WriteLine(sMensaje)
				Throw New Exception(sMensaje)
			End Try
			Return result
		End Function

		''' <summary>
		''' Devuelve el estado de la solicitud del Informe
		''' </summary>
		''' <param name="idRequest">Identificador del Informe</param>
		''' <returns></returns>
		Public Function GetStatusForRequest(ByVal idRequest As Integer) As Integer
			Dim result As Integer
			Try
				' With Ninguno the status comes back as 0, which the caller cannot tell apart from
				' a real status 0.
				Select Case ActiveService
					Case eActiveService.Facturak_Com_Mx
						Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakService.Service1
							result = ws.GetStatusForRequest(idRequest)
						End Using

					Case eActiveService.Facturak_Mx
						Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakMxService.Service1
							result = ws.GetStatusForRequest(idRequest)
						End Using

				End Select
			Catch ex As Exception
				Dim sMensaje As String
				sMensaje = String.Format("Error generado mientras se llevaba a cabo la ejecución del method {0}", ex.Message)
				Console.WriteLine(sMensaje)
				Throw New Exception(sMensaje)
			End Try

			Return result
		End Function

		Public Function GetReportInfo(ByVal idRequest As Integer) As Object
			' Typed as Object, so the service's report type reaches the caller unconverted. With
			' Ninguno it stays Nothing.
			Dim ReportInfo = Nothing
			Try
				Select Case ActiveService
					Case eActiveService.Facturak_Com_Mx
						Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakService.Service1
							ReportInfo = ws.GetReportInfo(idRequest)
						End Using

					Case eActiveService.Facturak_Mx
						Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakMxService.Service1
							ReportInfo = ws.GetReportInfo(idRequest)
						End Using
				End Select
			Catch ex As Exception
				Dim sMensaje As String
				sMensaje = String.Format("Error generado mientras se llevaba a cabo la ejecución del method {0}", ex.Message)
				Console.WriteLine(sMensaje)
				Throw New Exception(sMensaje)
			End Try
			Return ReportInfo
		End Function

#End Region

		Public Function FoliosIsValid(ByVal emisorRFC As String, ByVal numAprobac As String, ByVal anioAprobac As String, ByVal serie As String, ByVal folio As String) As String
			Dim result As String = String.Empty
			Try
				' With Ninguno the answer is String.Empty rather than a validation message.
				Select Case ActiveService
					Case eActiveService.Facturak_Com_Mx
						Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakService.Service1
							result = ws.FoliosIsValid(emisorRFC, numAprobac, anioAprobac, serie, folio)
						End Using
					Case eActiveService.Facturak_Mx
						Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakMxService.Service1
							result = ws.FoliosIsValid(emisorRFC, numAprobac, anioAprobac, serie, folio)
						End Using
				End Select
			Catch ex As Exception
				Dim sMensaje As String
				sMensaje = String.Format("Error generado mientras se llevaba a cabo la ejecución del method {0}", ex.Message)
				Console.WriteLine(sMensaje)
				Throw New Exception(sMensaje)
			End Try
			Return result
		End Function

		Public Function CertificateIsValid(ByVal emisorRFC As String, ByVal numCertificado As String, ByVal fechaEmisionCFD As DateTime) As String
			Dim result As String = String.Empty
			Try
				' With Ninguno the answer is String.Empty. No call reaches either host.
				Select Case ActiveService
					Case eActiveService.Facturak_Com_Mx
						Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakService.Service1
							result = ws.CertificateIsValid(emisorRFC, numCertificado, fechaEmisionCFD)
						End Using
					Case eActiveService.Facturak_Mx
						Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakMxService.Service1
							result = ws.CertificateIsValid(emisorRFC, numCertificado, fechaEmisionCFD)
						End Using
				End Select

			Catch ex As Exception
				Dim sMensaje As String
				sMensaje = String.Format("Error generado mientras se llevaba a cabo la ejecución del method {0}", ex.Message)
				Console.WriteLine(sMensaje)
				Throw New Exception(sMensaje)
			End Try
			Return result
		End Function

		''' <summary>
		''' Obtiene el listado de Comprobantes validos sobre una fecha dada
		''' </summary>
		''' <param name="EmisorRFC">Registro Federal del Contribuyen del emisor</param>
		''' <returns></returns>
		Public Function GetCFDIsXFechas(EmisorRFC As String, FechaInicio As DateTime, FechaFin As DateTime) As DataTable
			Dim result As DataTable
			Try
				' Ignores ActiveService and always calls the first host, even after
				' FacturakServiceActive has chosen the second one.
				Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakService.Service1
					'¿Cómo determino que manejo voy a libre o a tarifa?
					result = ws.GetCFDIsXFechas(EmisorRFC, FechaInicio, FechaFin)
				End Using
			Catch ex As Exception
				Dim sMessage As String = String.Format("Error generado mientras se llevaba a cabo la ejecución del método {0}", ex.Message)
				Console.WriteLine(sMessage)
				Throw New Exception(sMessage)
			End Try
			Return result
		End Function

		''' <summary>
		''' Actualiza el estatus del CFDI a cancelado
		''' </summary>
		''' <param name="EmisorRFC">RFC del contribuyente que envia la cancelación</param>
		''' <param name="UUID">identificador único que encuentra en el timbre fiscal de Facturak</param>
		''' <returns></returns>
		Public Function CancelaCFDI(EmisorRFC As String, UUID As String) As Boolean
			Dim result As Boolean
			Try
				' Goes to the CFDI service, not to either host chosen through ActiveService, and
				' applies no proxy settings.
				Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakCFDIService.Service
					'¿Cómo determino que manejo voy a libre o a tarifa?
					result = ws.CancelaCFDI(EmisorRFC, UUID)
				End Using
			Catch ex As Exception
				Dim sMessage As String = String.Format("Error generado mientras se llevaba a cabo la ejecución del método {0}", ex.Message)
				Console.WriteLine(sMessage)
				Throw New Exception(sMessage)
			End Try
			Return result
		End Function

		''' <summary>
		''' Regresa la URL de Facturak que deberá utilizarse para un RFC
		''' </summary>
		''' <param name="EmisorRFC">RFC del contribuyente a identificar su PAC</param>
		''' <returns></returns>
		Public Function GetPACByRFC(EmisorRFC As Object) As String
			Dim result As String
			Try
				' The RFC is taken as Object and converted with CStr, so a non-string value is
				' sent as its text form.
				Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakCFDIService.Service
					'¿Cómo determino que manejo voy a libre o a tarifa?
					result = ws.GetPACByCFDI(CStr(EmisorRFC))
				End Using
			Catch ex As Exception
				' Unlike the other methods, failures are not rethrown. Callers get this fixed text
				' instead of a URL and must compare against it to detect the error.
				result = "No encuentra FACTURAK ACTIVO"
			End Try
			Return result
		End Function

		Public Function HellowWorldCFDI() As String
			Dim result As String
			Try
				' Probe for the CFDI service only. Unlike HelloWorld, a failure here is rethrown.
				Using ws As New LORVAVEX.MINETRA.Satelites.Guardata.Core.FacturakCFDIService.Service

					result = ws.HelloWorld()
				End Using
			Catch ex As Exception
				Dim sMessage As String = String.Format("Error generado mientras se llevaba a cabo la ejecución del método {0}", ex.Message)
				Console.WriteLine(sMessage)
				Throw New Exception(sMessage)
			End Try
			Return result

		End Function

	End Class
End Namespace

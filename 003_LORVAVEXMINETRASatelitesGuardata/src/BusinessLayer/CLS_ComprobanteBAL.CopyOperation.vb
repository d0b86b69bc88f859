' Copies the eBook operation behind an electronic-invoice record into a new eBook document,
' validates CFDI XML against an XSD, asks the SAT consultation service for a CFDI's status, and
' passes other lookups to m_ComprobanteDAO. Both copy methods follow one path: load the
' comprobante, resolve its series to a book, import the operation's document, clear the
' invoice-related header columns, then save. The m_ComprobanteDAO field is shared state. Some
' methods assign it a new DAO on this instance's connection string, while others use it as it
' stands, so those need it assigned by an earlier call. EstatusAnteSAT changes the process-wide
' security protocol before calling the service.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports CFDLib.Facturak.Datos
Imports System.Xml.Schema
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports System.Net
Imports System.Windows.Forms

Namespace BusinessLayer
Partial Public Class CLS_ComprobanteBAL

#Region " CopyAndCreateOperationFromComprobante "
    ''' <summary>
    ''' Copia un registro de facturación elecontrónica
    ''' y lo guarda como un nuevo documento de eBook
    ''' </summary>
    ''' <param name="ComprobanteId">Id del registo de facturación electrónica</param>
    ''' <param name="ComprobanteBookId">Libro del registro de facturación electrónica</param>
    ''' <param name="SerieName">Nombre de la serie del libro</param>
    Public Function CopyAndCreateOperationFromComprobante(ByVal ComprobanteId As Integer, ByVal ComprobanteBookId As Integer, ByVal SerieName As String) As Boolean
        Try
            ' The lookup runs on a second CLS_ComprobanteBAL instance, not on Me. Id, book and
            ' series name are set on a probe object, and GetComprobante's result then replaces it;
            ' the OperationId read later comes from that result.
            Dim comprobanteBAL As New CLS_ComprobanteBAL

            Dim comprobanteInfo As New EntityObjects.CLS_ComprobanteInfo
            comprobanteInfo.Id = ComprobanteId
            comprobanteInfo.ComprobanteBookId = ComprobanteBookId
            comprobanteInfo.FolioSeries = SerieName
            comprobanteInfo = comprobanteBAL.GetComprobante(comprobanteInfo)

            ' The series name resolves to a series record. Its BookId selects both the book handed
            ' to the document object and the book the operation is imported from.
            Dim serieInfo As EntityObjects.CLS_SerieInfo = New BusinessLayer.CLS_SerieBAL().GetSeriesBySerie(SerieName)

            Dim bookDocument As CoreFoundation.eBook.BusinessLayer.CLS_Book_Document = New CoreFoundation.eBook.BusinessLayer.CLS_Book_Document(New CoreFoundation.eBook.BusinessLayer.CLS_Book().GetBook(serieInfo.BookId))

            ' After ImportDocument, dtEnc is checked. When it is Nothing or has no rows, nothing
            ' is saved, yet the function still returns True.
            bookDocument.ImportDocument(serieInfo.BookId, comprobanteInfo.OperationId) : If Not bookDocument.dtEnc Is Nothing Then
                If bookDocument.dtEnc.Rows.Count > 0 Then
                    ' Only the first header row is edited. Columns tied to the source's electronic
                    ' invoice are cleared, so the copy starts without that state: flags become
                    ' False, numeric columns 0, and the rest DBNull.
                    bookDocument.dtEnc.Rows(0).Item("bStampLiq") = False
                    bookDocument.dtEnc.Rows(0).Item("bEstadoMov") = False
                    bookDocument.dtEnc.Rows(0).Item("cSerieEFact") = DBNull.Value
                    bookDocument.dtEnc.Rows(0).Item("iNumDocEFact") = 0
                    bookDocument.dtEnc.Rows(0).Item("cCveSATEFact") = DBNull.Value
                    bookDocument.dtEnc.Rows(0).Item("bFacturaElectronica") = DBNull.Value
                    bookDocument.dtEnc.Rows(0).Item("cTipoRelFact") = DBNull.Value
                    bookDocument.dtEnc.Rows(0).Item("cTipoComprobante") = DBNull.Value


                    bookDocument.dtEnc.Rows(0).Item("FCVENIND") = 0
                    bookDocument.dtEnc.Rows(0).Item("FCVENEFE") = 0
                    bookDocument.dtEnc.Rows(0).Item("FCESTOPD") = DBNull.Value

                    bookDocument.dtEnc.Rows(0).Item("FCSTAASYNC") = DBNull.Value
                    bookDocument.dtEnc.Rows(0).Item("FCCONFOMAT") = DBNull.Value
                    bookDocument.dtEnc.Rows(0).Item("FCCONASYNC") = DBNull.Value
                    bookDocument.dtEnc.Rows(0).Item("FCWANASYNC") = DBNull.Value

                    bookDocument.dtEnc.Rows(0).Item("FCXMLUUID") = DBNull.Value
                    bookDocument.dtEnc.Rows(0).Item("FCTYPECOMP") = DBNull.Value

                    bookDocument.dtEnc.Rows(0).Item("FHANULADO") = DBNull.Value

                    ' Save's return value is discarded here, unlike in the re-invoicing variant.
                    bookDocument.Save()
                End If
            End If

            ' True comes back on every path that does not throw, including when no header row was
            ' found.
            Return True

        Catch ex As Exception
            Dim msg As String
            ' Every failure is rethrown as a plain Exception that carries only the original
            ' message, prefixed as shown, after it is also written to the console. The original
            ' exception type is not passed on.
            msg = String.Format("Error no se pudo realizar el proceso de copiado de la operación eBook; Detalle {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same copy path as CopyAndCreateOperationFromComprobante. It then writes the
    ''' relation type, the related UUID and the original invoice date onto the copy, and returns
    ''' Save's result instead of a Boolean.
    ''' </summary>
    Public Function CopyAndCreateOperationFromComprobanteRefacturacion(ByVal ComprobanteId As Integer, ByVal ComprobanteBookId As Integer, ByVal SerieName As String, ByVal TipoRelacion As String, ByVal UUIDRelacion As String, ByVal FHAFacturaOriginalRefact As Date) As Integer


        ' Stays 0 when dtEnc is Nothing or empty, because Save is never reached.
        Dim Resultado As Integer = 0

        Try
            Dim comprobanteBAL As New CLS_ComprobanteBAL

            Dim comprobanteInfo As New EntityObjects.CLS_ComprobanteInfo
            comprobanteInfo.Id = ComprobanteId
            comprobanteInfo.ComprobanteBookId = ComprobanteBookId
            comprobanteInfo.FolioSeries = SerieName
            comprobanteInfo = comprobanteBAL.GetComprobante(comprobanteInfo)

            Dim serieInfo As EntityObjects.CLS_SerieInfo = New BusinessLayer.CLS_SerieBAL().GetSeriesBySerie(SerieName)

            Dim bookDocument As CoreFoundation.eBook.BusinessLayer.CLS_Book_Document = New CoreFoundation.eBook.BusinessLayer.CLS_Book_Document(New CoreFoundation.eBook.BusinessLayer.CLS_Book().GetBook(serieInfo.BookId))

            bookDocument.ImportDocument(serieInfo.BookId, comprobanteInfo.OperationId) : If Not bookDocument.dtEnc Is Nothing Then
                If bookDocument.dtEnc.Rows.Count > 0 Then
                    bookDocument.dtEnc.Rows(0).Item("bStampLiq") = False
                    bookDocument.dtEnc.Rows(0).Item("bEstadoMov") = False
                    bookDocument.dtEnc.Rows(0).Item("cSerieEFact") = DBNull.Value
                    bookDocument.dtEnc.Rows(0).Item("iNumDocEFact") = 0
                    bookDocument.dtEnc.Rows(0).Item("cCveSATEFact") = DBNull.Value
                    bookDocument.dtEnc.Rows(0).Item("bFacturaElectronica") = DBNull.Value
                    bookDocument.dtEnc.Rows(0).Item("cTipoRelFact") = DBNull.Value
                    bookDocument.dtEnc.Rows(0).Item("cTipoComprobante") = DBNull.Value


                    bookDocument.dtEnc.Rows(0).Item("FCVENIND") = 0
                    bookDocument.dtEnc.Rows(0).Item("FCVENEFE") = 0
                    bookDocument.dtEnc.Rows(0).Item("FCESTOPD") = DBNull.Value

                    bookDocument.dtEnc.Rows(0).Item("FCSTAASYNC") = DBNull.Value
                    bookDocument.dtEnc.Rows(0).Item("FCCONFOMAT") = DBNull.Value
                    bookDocument.dtEnc.Rows(0).Item("FCCONASYNC") = DBNull.Value
                    bookDocument.dtEnc.Rows(0).Item("FCWANASYNC") = DBNull.Value

                    bookDocument.dtEnc.Rows(0).Item("FCXMLUUID") = DBNull.Value
                    bookDocument.dtEnc.Rows(0).Item("FCTYPECOMP") = DBNull.Value

                    bookDocument.dtEnc.Rows(0).Item("FHANULADO") = DBNull.Value


                    ' These relation columns are written after the reset block, so they survive
                    ' the copy. The separate cTipoRelFact column stays DBNull.
                    bookDocument.dtEnc.Rows(0).Item("FCTipoRel") = TipoRelacion
                    bookDocument.dtEnc.Rows(0).Item("FCUUIDRel") = UUIDRelacion

                    bookDocument.dtEnc.Rows(0).Item("FHAFACADIOPE") = FHAFacturaOriginalRefact

                    ' The integer from Save becomes the function's result.
                    Resultado = bookDocument.Save()
                End If
            End If


        Catch ex As Exception
            Dim msg As String
            msg = String.Format("Error no se pudo realizar el proceso de copiado de la operación eBook; Detalle {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try

        Return Resultado

    End Function
#End Region

    ''' <summary>
    ''' IsCFDXmlValid resets both fields at the start of every call and reports their values after
    ''' the whole document has been read.
    ''' </summary>
    Private bh As Boolean
    Private bi As String
    ''' <summary>
    ''' The XML and the XSD arrive as strings and are read from UTF-8 memory streams. The Boolean in
    ''' bh is returned, and the text in bi goes out through ResultMessage.
    ''' </summary>
    Public Function IsCFDXmlValid(XSDString As String, XMLString As String, ByRef ResultMessage As String) As Boolean
        Try
            bh = True
            bi = String.Empty


            Reader = New XmlTextReader(New MemoryStream(Encoding.UTF8.GetBytes(XMLString)))
            ' With no resolver, external DTDs or entities referenced by the XML are not fetched
            ' while it is read.
            Reader.XmlResolver = Nothing
            Dim xsdms As New MemoryStream(Encoding.UTF8.GetBytes(XSDString))


            Dim sch As New XmlSchema()
            ' Validate receives problems found while parsing the schema itself. The same handler
            ' is attached to the reader settings for problems found in the instance document.
            ' Because a handler is attached, validation errors go to it and reading continues,
            ' instead of an XmlSchemaValidationException being thrown at the first error.
            sch = XmlSchema.Read(xsdms, AddressOf Validate)


            Dim Settings As New XmlReaderSettings
            Settings.ValidationType = ValidationType.Schema
            Settings.Schemas.Add(sch)
            AddHandler Settings.ValidationEventHandler, AddressOf Validate


            Dim xr As XmlReader = XmlReader.Create(Reader, Settings)
            ' Validation happens only as the reader advances, so the empty loop reads to the end
            ' to check every node.
            While xr.Read()
            End While
            xr.Close()
            ResultMessage = bi
            Return bh


        Catch ex As UnauthorizedAccessException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Public Function GetComprobantesEmitidos_ByFolioNumber(FolioNumber As Integer) As DataTable
        ' Creates a fresh DAO on the instance's connection, which also sets the field for later
        ' methods that rely on it.
        m_ComprobanteDAO = New DataLayer.CLS_ComprobanteDAO() With {.ConnectionString = Me.ConnectionString}
        Return m_ComprobanteDAO.GetComprobantesEmitidosTable_ByFolioNumber(FolioNumber)
    End Function

    ''' <summary>
    ''' Returns the state reported by the SAT service, trimmed and upper-cased. The result is an
    ''' empty string when the service returns no Acuse or when any exception occurs.
    ''' </summary>
    Public Function EstatusAnteSAT(ByVal RFCEmisor As String, ByVal RFCReceptor As String, ByVal Total As Double, ByVal UUID As String) As String

        Dim Resultado As String = String.Empty


        Try
            ' This sets ServicePointManager for the whole process, not just this client, and it
            ' applies to every connection opened afterwards.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            Dim clientE As New ConsultaCFDI.ConsultaCFDIServiceClient

            Using (clientE)
                ' Total is written with ten integer and six decimal digits, so 1234.5 becomes
                ' "0000001234.500000". An RFC that arrives escaped as "&amp;" is sent as "%26" so
                ' the ampersand does not split the query string.
                Dim Parametro As String = String.Format("?re={0}&rr={1}&tt={2}&id={3}", RFCEmisor.Replace("&amp;", "%26"), RFCReceptor.Replace("&amp;", "%26"), Convert.ToDecimal(Total).ToString("0000000000.000000"), UUID)
                Dim Acc As Facturak.ConsultaCFDI.Acuse
                Acc = clientE.Consulta(Parametro)

                If Acc IsNot Nothing Then
                    ' Trimming and upper-casing let callers compare the state with fixed
                    ' upper-case text, whatever spacing or casing the service sends.
                    Resultado = Acc.Estado.Trim.ToUpper()
                End If
            End Using
        Catch ex As Exception
            ' Errors are shown to the user in a message box instead of being thrown, so the caller
            ' only sees the empty result.
            MessageBox.Show(ex.Message, "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        Return Resultado
    End Function

    Public Function ExtraerQRDeImagenesDePDF(fileName As String) As String
        Dim result As String = String.Empty


        Return result
    End Function

    ''' <summary>
    ''' Uses m_ComprobanteDAO as it is and does not create one. The field must already be assigned,
    ''' for example by GetComprobantesEmitidos_ByFolioNumber, ReconstruirPrefactura or
    ''' GetCresfact06.
    ''' </summary>
    Public Function GetComprobantesHastaLaFecha(FechaCorte As Date) As DataTable
        Return Me.m_ComprobanteDAO.GetComprobantesHastaLaFecha(FechaCorte)
    End Function

    ''' <summary>
    ''' When Filters is omitted, an empty string is passed to the DAO.
    ''' </summary>
    Public Function GetDBTable(BookName As String, Fields As String, Optional Filters As String = "") As DataTable
        Return Me.m_ComprobanteDAO.GetDBTable(BookName, Fields, Filters)
    End Function


    ''' <summary>
    ''' No return type is declared, so the function returns Object. Like GetCresfact06, it first
    ''' assigns m_ComprobanteDAO a new DAO on this instance's connection string. The bare Throw
    ''' rethrows the exception unchanged, with its stack trace.
    ''' </summary>
    Public Function ReconstruirPrefactura(BookID As Integer, ValorUnitario As Decimal, NoIdentificacion As String, NUMDOC As Integer)
        Try
            m_ComprobanteDAO = New DataLayer.CLS_ComprobanteDAO With {.ConnectionString = Me.ConnectionString}
            Return m_ComprobanteDAO.ReconstruirPrefactura(BookID, ValorUnitario, NoIdentificacion, NUMDOC)
        Catch
            Throw
        End Try
    End Function

    Public Function GetCresfact06(NumControl As String, BookId As Integer, SeriesFolios As String) As String
        Try
            m_ComprobanteDAO = New DataLayer.CLS_ComprobanteDAO With {.ConnectionString = Me.ConnectionString}
            Return m_ComprobanteDAO.GetCresfact06(NumControl, BookId, SeriesFolios)
        Catch ex As Exception

            ' The cause's message is kept, but the original exception type and stack are replaced.
            Throw New Exception(String.Format("Ocurrio un error al recuperar las cantidades, Causa:{0}", ex.Message))

        End Try
    End Function

    ''' <summary>
    ''' This method, like GetCountEmployees, GetCatalogos and GetTopEmployeesAll, relies on
    ''' m_ComprobanteDAO having been assigned earlier.
    ''' </summary>
    Function GetEmployeedAll() As DataTable
        Dim dt As DataTable
        dt = Me.m_ComprobanteDAO.GetEmployeedAll()
        Return dt
    End Function

    Function GetCountEmployees() As DataTable
        Dim dt As DataTable
        dt = Me.m_ComprobanteDAO.GetCountEmployees()
        Return dt
    End Function

    Function GetCatalogos() As DataTable
        Dim Dt As DataTable
        Dt = Me.m_ComprobanteDAO.GetCatalogos()
        Return Dt
    End Function

    Function GetTopEmployeesAll(Registros As Integer) As DataTable
        Dim dt As DataTable
        dt = Me.m_ComprobanteDAO.GetTopEmployeesAll(Registros)
        Return dt
    End Function

    Function MarcaEmployeeEspirit(CveTrabajador As String) As Integer
        Dim Resultado As Integer = -1

        Resultado = Me.m_ComprobanteDAO.MarcaEmployeeEspirit(CveTrabajador)

        Return 0
    End Function
    ''' <summary>
    ''' Returns the index of the first table whose name equals TableName and that has a column named
    ''' FieldName. For tables "A" and "B" where only "B" holds the field, the result is 1. When no
    ''' table matches, when the set has no tables (loop 0 to -1), or when an exception is caught,
    ''' the result is 0, the same value as a match at index 0.
    ''' </summary>
    Public Function GetIndexFromDataSet(DataSet As DataSet, TableName As String, FieldName As String) As Integer
        Try
            Dim i As Integer
            Dim CountTable As Integer = DataSet.Tables.Count - 1
            Dim Result As Integer
            For i = 0 To CountTable
                If DataSet.Tables(i).TableName = TableName Then
                    If DataSet.Tables(i).Columns.Contains(FieldName) Then
                        Result = i
                        Exit For
                    End If
                End If

            Next
            Return Result
        Catch
            Return 0
        End Try
    End Function

    Public Function ValidarOC(OrdenCompra As Integer) As Integer

        ' Assigning to the function name sets the value the function returns.
        ValidarOC = Me.m_ComprobanteDAO.ValidarOC(OrdenCompra)

    End Function

    ''' <summary>
    ''' The three GetXml overloads differ only in their lookup key: the comprobante object, the UUID
    ''' with a book, or the UUID alone. Each wraps a failure in a new Exception carrying only the
    ''' message.
    ''' </summary>
    Public Function GetXml(ComprobanteInfo As CLS_ComprobanteInfo) As String
        Try
            Return m_ComprobanteDAO.GetXml(ComprobanteInfo)
        Catch ex As Exception
            Throw New Exception(String.Format("Error al consultar el XMl, Detalle:{0}", ex.Message))
        End Try
    End Function

    Public Function GetXml(UUID As String, BookId As Integer) As String
        Try
            Return m_ComprobanteDAO.GetXml(UUID, BookId)
        Catch ex As Exception
            Throw New Exception(String.Format("Error al consultar el XMl, Detalle:{0}", ex.Message))
        End Try
    End Function

    Public Function GetXml(UUID As String) As String
        Try
            Return m_ComprobanteDAO.GetXml(UUID)
        Catch ex As Exception
            Throw New Exception(String.Format("Error al consultar el XMl, Detalle:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' The cancellation-receipt overloads mirror the GetXml ones, with the same keys and the same
    ''' way of wrapping errors.
    ''' </summary>
    Public Function GetXmlAcuseCancelado(ComprobanteInfo As CLS_ComprobanteInfo) As String
        Try
            Return m_ComprobanteDAO.GetXmlAcuseCancelado(ComprobanteInfo)
        Catch ex As Exception
            Throw New Exception(String.Format("Error al consultar el XMl del acuse de cancelado, Detalle:{0}", ex.Message))
        End Try
    End Function

    Public Function GetXmlAcuseCancelado(UUID As String, BookId As Integer) As String
        Try
            Return m_ComprobanteDAO.GetXmlAcuseCancelado(UUID, BookId)
        Catch ex As Exception
            Throw New Exception(String.Format("Error al consultar el XMl del acuse de cancelado, Detalle:{0}", ex.Message))
        End Try
    End Function

    Public Function GetXmlAcuseCancelado(UUID As String) As String
        Try
            Return m_ComprobanteDAO.GetXmlAcuseCancelado(UUID)
        Catch ex As Exception
            Throw New Exception(String.Format("Error al consultar el XMl del acuse de cancelado, Detalle:{0}", ex.Message))
        End Try
    End Function

    Public Function GetAyudaPagosCancelados(RFCCliente As String) As DataTable
        Try
            Return m_ComprobanteDAO.GetAyudaPagosCancelados(RFCCliente)
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Passes both tables straight to the DAO, which returns the resulting table.
    ''' </summary>
    Public Function RemoverSeriePago(dt As DataTable, dtPagos As DataTable) As DataTable
        Return m_ComprobanteDAO.RemoverSeriePago(dt, dtPagos)
    End Function

    ''' <summary>
    ''' GetComprobante2 looks up a comprobante by UUID within a book. The next method looks one up
    ''' by document number and registration date. Both use m_ComprobanteDAO as it stands.
    ''' </summary>
    Public Function GetComprobante2(UUID As String, BookId As Integer) As CLS_ComprobanteInfo
        Return Me.m_ComprobanteDAO.GetComprobante2(UUID, BookId)
    End Function

    Public Function GetComprobanteByNum_DocFecha(Num_Doc As String, FechaAlta As Date) As CLS_ComprobanteInfo
        Return Me.m_ComprobanteDAO.GetComprobanteByNum_DocFecha(Num_Doc, FechaAlta)
    End Function

End Class
End Namespace

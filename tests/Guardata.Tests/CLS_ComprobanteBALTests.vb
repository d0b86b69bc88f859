Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>CLS_ComprobanteBAL's operation look-up, XML check and invoice look-ups in the monthly books (with CLS_ComprobanteDAO's writing of them), and the book classes it uses (CLS_Book_Document, CLS_CompaniaBAL, CLS_Book.GetBook by Id).</summary>
Public Class CLS_ComprobanteBALTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' The class fixture is built once and shared by every test in this class, so rows and tables
    ''' one test creates are still there for the next one.
    ''' </summary>
    Private ReadOnly oDb As SqlServerFixture

    Public Sub New(ByVal Db As SqlServerFixture)
        oDb = Db
    End Sub

    ''' <summary>
    ''' Returns the eBooks Id of the Facturacion book, creating its header and detail tables and
    ''' catalog entry only on the first call.
    ''' </summary>
    Private Function LibroFacturacion() As Integer
        ' The count check lets several tests call this on the shared database; without it the
        ' second CREATE TABLE would fail because the table already exists.
        If CInt(oDb.Execute("SELECT COUNT(*) FROM eBooks WHERE Name = N'Facturacion'")) = 0 Then
            oDb.Execute("CREATE TABLE Facturacion (Id INT IDENTITY(1,1) PRIMARY KEY, CtdoTipoComprobante NVARCHAR(5), CtdoFolio INT, Pedimento NVARCHAR(100))")
            oDb.Execute("CREATE TABLE FacturacionDet (Id INT IDENTITY(1,1) PRIMARY KEY, FacturaId INT, Concepto NVARCHAR(50))")
            ' The catalog row ties the two tables together: detail rows point at their header
            ' through FacturaId, which matches the header's Id key.
            oDb.Execute("INSERT INTO eBooks (Name, HeaderTable, DetailTable, PrimaryKey, LinkColumn) VALUES (N'Facturacion', N'Facturacion', N'FacturacionDet', N'Id', N'FacturaId')")
        End If
        Return CInt(oDb.Execute("SELECT Id FROM eBooks WHERE Name = N'Facturacion'"))
    End Function

    <Fact>
    Public Sub GetOperationDataTable_ReadsTheTTHeaderWithThatFolio()
        Dim iBook As Integer = LibroFacturacion()
        ' Folio 71 is stored with type TT and folio 72 with type FA, so the look-ups below show
        ' that the folio alone does not select a row.
        oDb.Execute("INSERT INTO Facturacion (CtdoTipoComprobante, CtdoFolio, Pedimento) VALUES (N'TT', 71, N'A'), (N'FA', 72, N'B')")
        Dim oBal As New CLS_ComprobanteBAL
        ' The test expects a table named OperacionTable that holds just the TT header with folio
        ' 71.
        Dim dt As DataTable = oBal.GetOperationDataTable(iBook, 71)
        Assert.Equal("OperacionTable", dt.TableName)
        Assert.Equal("A", dt.Rows.Cast(Of DataRow).Single()("Pedimento"))
        ' Folio 72 exists but only as an FA row, so the look-up is expected to give Nothing rather
        ' than an empty table.
        Assert.Null(oBal.GetOperationDataTable(iBook, 72))
        Assert.Equal("Facturacion", New CLS_Book().GetBook(iBook).Name)
    End Sub

    <Fact>
    Public Sub BookDocument_SavesTheImportedOperationAndItsLinesAsANewOne()
        Dim iBook As Integer = LibroFacturacion()
        ' SCOPE_IDENTITY in the same batch returns the Id of the header just inserted, which the
        ' detail rows then point at.
        Dim iId As Integer = CInt(oDb.Execute("INSERT INTO Facturacion (CtdoTipoComprobante, CtdoFolio) VALUES (N'FA', 81); SELECT CAST(SCOPE_IDENTITY() AS INT)"))
        oDb.Execute("INSERT INTO FacturacionDet (FacturaId, Concepto) VALUES (@Id, N'uno'), (@Id, N'dos')", New SqlClient.SqlParameter("@Id", iId))
        Dim oDoc As New CLS_Book_Document(New CLS_Book().GetBook(iBook))
        ' The header is loaded into dtEnc and its lines come with it; changing the folio before
        ' Save shows that the saved copy takes the edited values.
        oDoc.ImportDocument(iBook, iId)
        oDoc.dtEnc.Rows(0)("CtdoFolio") = 82
        Dim iNuevo As Integer = oDoc.Save()
        ' Save is expected to insert a new header rather than overwrite the imported one, so its
        ' Id differs from iId.
        Assert.NotEqual(iId, iNuevo)
        Assert.Equal(82, CInt(oDb.Execute("SELECT CtdoFolio FROM Facturacion WHERE Id = @Id", New SqlClient.SqlParameter("@Id", iNuevo))))
        ' Both imported lines must now also point at the new header, which shows that Save copies
        ' the detail rows under the new Id.
        Assert.Equal(2, CInt(oDb.Execute("SELECT COUNT(*) FROM FacturacionDet WHERE FacturaId = @Id AND Concepto IN (N'uno', N'dos')", New SqlClient.SqlParameter("@Id", iNuevo))))
    End Sub

    <Fact>
    Public Sub GetCompaniaInfo_NothingWithoutARecord_ThenTheAddress()
        ' The CompanyInfo table starts empty here, and with no record the method returns Nothing
        ' instead of an empty object.
        Assert.Null(New CLS_CompaniaBAL().GetCompaniaInfo())
        oDb.Execute("INSERT INTO CompanyInfo (Calle, noExterior, Municipio, CodigoPostal) VALUES (N'Reforma', N'10', N'Cuauhtémoc', N'06600')")
        Dim oInfo = New CLS_CompaniaBAL().GetCompaniaInfo()
        Assert.Equal("Reforma", oInfo.DomicilioFical.Calle)
        Assert.Equal("06600", oInfo.DomicilioFical.CodigoPostal)
        ' noInterior was not inserted, so its column is NULL, and it is expected to come back as
        ' an empty string.
        Assert.Equal("", oInfo.DomicilioFical.noInterior)
        ' The table is emptied again because the Null check at the start of this test relies on it
        ' having no record.
        oDb.Execute("DELETE FROM CompanyInfo")
    End Sub

    <Fact>
    Public Sub IsCFDXmlValid_CollectsTheSchemaProblems()
        ' The schema allows one element a with a required attribute n of type xs:int.
        Dim sXsd As String = "<xs:schema xmlns:xs=""http://www.w3.org/2001/XMLSchema""><xs:element name=""a""><xs:complexType><xs:attribute name=""n"" type=""xs:int"" use=""required""/></xs:complexType></xs:element></xs:schema>"
        Dim sMensaje As String = Nothing
        ' sMensaje is passed by reference. A valid document sets it to an empty string, not
        ' Nothing, even though it started as Nothing.
        Assert.True(New CLS_ComprobanteBAL().IsCFDXmlValid(sXsd, "<a n=""1""/>", sMensaje))
        Assert.Equal("", sMensaje)
        ' The value "x" is not an int, so validation fails and the schema error is left in
        ' sMensaje.
        Assert.False(New CLS_ComprobanteBAL().IsCFDXmlValid(sXsd, "<a n=""x""/>", sMensaje))
        Assert.NotEqual("", sMensaje)
    End Sub

    <Fact>
    Public Sub GetComprobantesEmitidosTable_ReadsTheClientsRowsOfTheIssuedBooksByDate()
        ' Two monthly books, August and September 2031, are created and registered under the same
        ' name as their table.
        For Each sMes In {"2031_08", "2031_09"}
            oDb.Execute("CREATE TABLE Comprobante_" & sMes & " (Id INT IDENTITY(1,1) PRIMARY KEY, ReceptorRfc NVARCHAR(13), InvoiceDate DATETIME)")
            oDb.Execute("INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'Comprobante_" & sMes & "', N'Comprobante_" & sMes & "', N'Id')")
        Next
        ' This catalog entry names a table that is never created, and none of its rows appear in
        ' the expected result below.
        oDb.Execute("INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'ComprobanteXLibro', N'SinTabla', N'Id')")
        oDb.Execute("INSERT INTO Comprobante_2031_09 (ReceptorRfc, InvoiceDate) VALUES ('CLI010101AAA', '2031-09-01')")
        ' The rows are inserted out of date order, and the OTR row belongs to a different client.
        oDb.Execute("INSERT INTO Comprobante_2031_08 (ReceptorRfc, InvoiceDate) VALUES ('CLI010101AAA', '2031-08-09'), ('OTR010101AAA', '2031-08-01'), ('CLI010101AAA', '2031-08-02')")
        Dim dt As DataTable = New CLS_ComprobanteBAL().GetComprobantesEmitidosTable("CLI010101AAA")
        ' The expected rows are the client's three invoices from both books in ascending date
        ' order: 08-02 and 08-09 from August, then 09-01 from September. The OTR row is left out.
        Assert.Equal({New Date(2031, 8, 2), New Date(2031, 8, 9), New Date(2031, 9, 1)}, dt.Rows.Cast(Of DataRow).Select(Function(r) CDate(r("InvoiceDate"))))
    End Sub

    ''' <summary>
    ''' Creates a header-only book whose columns are all nullable NVARCHAR(MAX). Names are bracketed
    ''' so accented names such as Versión work. The book is registered with its table name as its
    ''' catalog name.
    ''' </summary>
    Private Sub Libro(ByVal Nombre As String, ByVal Columnas As IEnumerable(Of String))
        oDb.Execute(String.Format("CREATE TABLE {0} (Id INT IDENTITY(1,1) PRIMARY KEY, {1})", Nombre, String.Join(", ", Columnas.Select(Function(c) "[" & c & "] NVARCHAR(MAX) NULL"))))
        ' One @N parameter fills both the Name and the HeaderTable value.
        oDb.Execute("INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (@N, @N, N'Id')", New SqlClient.SqlParameter("@N", Nombre))
    End Sub

    <Fact>
    Public Sub ExisteComprobante_FindsTheInvoiceInItsMonthlyBookBySeriesFolioUuidOrIssuer()
        Libro("eFact_Cfds_203108", {"IdComprobante", "Id_Ct", "Versión", "FolioApprovalNumber", "FolioApprovalYear", "Serie", "FolioNumber", "NumeroCertificado", "CadenaOriginalSat", "SelloDigital", "CFDXML",
            "Expedición", "FechaCreacion", "Modalidad", "CBId", "Id_CB", "CId", "Envio", "EMail", "Cancelado", "CanceladoEl", "isCancelledSAT", "CanceladoTimestamp", "isProgramado", "isPaid", "PaidOn",
            "NumeroControl", "ReceptorRfc", "IMP_Num", "SubTotal", "IVA", "IvaRET", "IsrRET", "MTotal", "UUID", "TimbreFechaTimbrado", "Id_Emp", "RazonSocialRFC", "EMP_Num", "Moneda", "Paridad",
            "Departamento", "isInGuardata", "isValid", "isCancelledInGuardata", "PDFFile", "DN2", "AcuseCancelado", "PSECFDI", "TotalEnLetras", "CertificadoSAT", "TimbreDigital", "EstadoPagado",
            "EstatusCancelacion", "PSECFDICAN", "FolioCancelacion", "Cliente", "AgrupacionId", "fldSerie", "udsFolio", "udsUUID"})
        ' Every value is inserted as text because every column of the book is NVARCHAR.
        ' IdComprobante 8 is the Id the look-up is expected to report, not the identity 1 of the
        ' row.
        oDb.Execute("INSERT INTO eFact_Cfds_203108 (IdComprobante, FolioApprovalNumber, FolioApprovalYear, [Expedición], FechaCreacion, Modalidad, CBId, CId, Cancelado, SubTotal, IVA, MTotal, " &
                    "UUID, udsUUID, fldSerie, udsFolio, RazonSocialRFC) VALUES (N'8', N'0', N'0', N'2031-08-15', N'2031-08-15', N'1', N'1', N'1', N'0', N'100', N'16', N'116', " &
                    "N'E8E8', N'E8E8', N'A', N'105', N'EMI010101AAA')")
        Dim oBal As New CLS_ComprobanteBAL
        ' Every invoice built here has series A, folio 105 and a date in August 2031, so they all
        ' point at the eFact_Cfds_203108 book.
        Dim Factura = Function(Version As String, UUID As String, RFC As String) New CLS_ComprobanteInfo With {
            .Version = Version, .FolioSeries = "A", .FolioNumber = "105", .UUID = UUID, .EmisorRFC = RFC, .InvoiceDate = New Date(2031, 8, 20)}

        Dim oInfo As CLS_ComprobanteInfo = Factura("3.3", "E8E8", "")
        ' No book name is passed here, so the book is taken from the invoice date; the invoice is
        ' found by series, folio and UUID.
        Assert.True(oBal.ExisteComprobante(oInfo))
        ' On a match, oInfo.Id is filled from the stored IdComprobante, which is 8.
        Assert.Equal(8, oInfo.Id)
        Assert.True(oBal.ExisteComprobante(Factura("4.0", "E8E8", "")))
        ' Series and folio match but UUID F9F9 does not, so the invoice is not found.
        Assert.False(oBal.ExisteComprobante(Factura("4.0", "F9F9", "")))
        ' With version 3.2 and an empty UUID, the match relies on the issuer RFC in the book named
        ' explicitly.
        Assert.True(oBal.ExisteComprobante(Factura("3.2", "", "EMI010101AAA"), "eFact_Cfds_203108"))
        Assert.False(oBal.ExisteComprobante(Factura("3.2", "", "OTR010101AAA"), "eFact_Cfds_203108"))
    End Sub
End Class

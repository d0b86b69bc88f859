Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.NorlaVik.DataLayer.Complementos

''' <summary>NorlaVik's received payments: the payments of a complement (IDENC = the complement) with the related documents of each payment.</summary>
Public Class CLS_RecepcionPagosDAOTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' Fixture whose database holds CPENC, CDETA and the complement tables.
    ''' </summary>
    Private ReadOnly oDb As SqlServerFixture

    Public Sub New(ByVal Db As SqlServerFixture)
        oDb = Db
    End Sub

    ''' <summary>
    ''' Complemento goes into OperacionId, the complement the payment hangs under. The other fields
    ''' are fixed text values.
    ''' </summary>
    Private Shared Function Pago(ByVal Complemento As Integer) As CLS_Pago
        Return New CLS_Pago With {.OperacionId = Complemento, .CuentaPago = "1020-001", .FechaPago = "2023-05-10", .FormaDePagoP = "03", .MonedaP = "MXN", .TipoCambioP = "1",
            .Monto = "1160.00", .NumOperacion = "OP-1", .RFC = "XAXX010101000", .NoDeControl = "NC-1"}
    End Function

    <Fact>
    Public Sub Insert2_PaymentAndItsDocumentReadBackByComplement()
        Dim oDao As New CLS_RecepcionPagosDAO
        ' Insert2 returns the new payment's Id.
        Dim iPago As Integer = oDao.Insert2(Pago(71))
        ' The related document's OperacionId is the payment's Id, not the complement's.
        oDao.Insert3(New CLS_DoctoRelacionado With {.OperacionId = iPago, .IdDocumento = "33333333-CCCC-4000-8000-000000000001", .Serie = "A", .Folio = "15", .MonedaDR = "MXN",
            .MetodoDePagoDR = "PPD", .NumParcialidad = "1", .ImpSaldoAnt = "1160.00", .ImpPagado = "1160.00", .ImpSaldoInsoluto = "0.00"})

        ' Reading by complement 71 gives its payments, each with its related documents loaded.
        Dim oLeido As CLS_Pago = Assert.Single(oDao.GetComplementoByOperationId2(71))
        Assert.Equal(iPago, oLeido.Id)
        Assert.Equal("1020-001", oLeido.CuentaPago)
        ' FechaPago was stored from the text "2023-05-10" and reads back as that date.
        Assert.Equal(New Date(2023, 5, 10), CDate(oLeido.FechaPago))
        Assert.Equal("1160.00", oLeido.Monto)
        Assert.Equal("NC-1", oLeido.NoDeControl)
        Dim oDocto As CLS_DoctoRelacionado = Assert.Single(oLeido.Documentos)
        Assert.Equal("33333333-CCCC-4000-8000-000000000001", oDocto.IdDocumento)
        Assert.Equal("0.00", oDocto.ImpSaldoInsoluto)
        ' With no taxes stored, Impuestos is an empty list rather than Nothing.
        Assert.Empty(oLeido.Impuestos)
        ' Complement 72 has no payments, so the result is empty.
        Assert.Empty(oDao.GetComplementoByOperationId2(72))
    End Sub

    <Fact>
    Public Sub Update2_RewritesThePaymentButNotItsComplementNorControlNumber()
        Dim oDao As New CLS_RecepcionPagosDAO
        Dim oPago As CLS_Pago = Pago(81)
        oPago.Id = oDao.Insert2(oPago)
        oPago.Monto = "500.00"
        oPago.CuentaPago = "1020-002"
        ' OperacionId and NoDeControl are changed along with the amount and account, so the check
        ' can show which fields Update2 writes.
        oPago.OperacionId = 82
        oPago.NoDeControl = "NC-2"

        ' Update2 returns the payment's Id.
        Assert.Equal(oPago.Id, oDao.Update2(oPago))
        ' The payment is still under complement 81, so OperacionId was not rewritten.
        Dim oLeido As CLS_Pago = Assert.Single(oDao.GetComplementoByOperationId2(81))
        Assert.Equal("500.00", oLeido.Monto)
        Assert.Equal("1020-002", oLeido.CuentaPago)
        ' The control number stays "NC-1".
        Assert.Equal("NC-1", oLeido.NoDeControl)
    End Sub
    <Fact>
    Public Sub Insert_ComplementReadsBackByItsOperationWithItsPayments()
        Dim oDao As New CLS_RecepcionPagosDAO
        ' Insert returns the complement's Id, and the payment below is hung under that Id.
        Dim iId As Integer = oDao.Insert(New CLS_ComplementosPagosInfo With {.Version = "1.0", .OperacionId = 91, .OperacionBookId = 5})
        Dim iPago As Integer = oDao.Insert2(Pago(iId))

        ' The complement is found by book 5 and operation 91 together.
        Dim oLeido As CLS_ComplementosPagosInfo = oDao.GetComplementoByOperationId(5, 91)
        Assert.Equal({iId, 91, 5}, {oLeido.Id, oLeido.OperacionId, oLeido.OperacionBookId})
        Assert.Equal(iPago, Assert.Single(oLeido.Pagos).Id)
        ' With book 6 nothing matches, and the result is an object with Id 0, not Nothing.
        Assert.Equal(0, oDao.GetComplementoByOperationId(6, 91).Id)
    End Sub

    <Fact>
    Public Sub GetCFDXMLByPagos_ReadsTheStampedXmlOfThePaymentDocument()
        ' The payment document numbered NC-91 carries IDENC 91, the same value as the XML row
        ' below.
        oDb.Execute("INSERT INTO CPENC (Num_Doc, Comprobante, IDENC) VALUES (N'NC-91', N'1', 91)")
        oDb.Execute("INSERT INTO CFDXML_FACT (IDENC, UUID, cfdi_xml) VALUES (91, N'44444444-DDDD-4000-8000-000000000001', N'<cfdi:Comprobante/>')")
        Dim oBal As New LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.Complementos.CLS_RecepcionPagosBAL
        ' The result is indexed by column name; cfdi_xml holds the stored XML text.
        Assert.Equal("<cfdi:Comprobante/>", oBal.GetCFDXMLByPagos("NC-91", "44444444-DDDD-4000-8000-000000000001")("cfdi_xml"))
        ' An unknown control number gives Nothing.
        Assert.Null(oBal.GetCFDXMLByPagos("NC-92", "44444444-DDDD-4000-8000-000000000001"))
    End Sub

    ' The related documents of an operation's prepaid payments hang under each payment (IDENC = the payment's ID).
    <Fact>
    Public Sub DeletePagosPagoPrepago_DeletesTheDocumentsOfItsPaymentsOnly()
        ' The payment row belongs to operation 195, with its BookId stored as the text '7'.
        oDb.Execute("INSERT INTO CPENC (BookId, IDENC) VALUES (N'7', 195)")
        Dim iPago As Integer = CInt(oDb.Execute("SELECT ID FROM CPENC WHERE IDENC = 195"))
        oDb.Execute(String.Format("INSERT INTO CDETA (IDENC) VALUES ({0})", iPago))
        ' This CDETA row hangs directly under 195 and not under a payment, so it must survive.
        oDb.Execute("INSERT INTO CDETA (IDENC) VALUES (195)")

        ' One row is deleted: the document under the payment.
        Assert.Equal(1, New CLS_RecepcionPagosDAO().DeletePagosPagoPrepago(7, 195))
        Assert.Equal({0, 1}, {CInt(oDb.Execute(String.Format("SELECT COUNT(*) FROM CDETA WHERE IDENC = {0}", iPago))), CInt(oDb.Execute("SELECT COUNT(*) FROM CDETA WHERE IDENC = 195"))})
    End Sub

    ' A payment tied to an invoice keeps the invoice's book (BookId) and its ID (Comprobante).
    <Fact>
    Public Sub GetComprobantesByUUID_ReadsThePaidInvoiceFromItsBook()
        ' CDETA gets a UUID column that the lookup below reads.
        oDb.Execute("ALTER TABLE CDETA ADD UUID NVARCHAR(60) NULL")
        ' The table is used as an invoice book whose rows hold the paid invoice's data.
        oDb.Execute("CREATE TABLE FacturasPagadas (ID INT IDENTITY(1,1) PRIMARY KEY, UUID NVARCHAR(60), Emisor NVARCHAR(20), Receptor NVARCHAR(20), FechaFacturacion NVARCHAR(20))")
        oDb.Execute("INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'FacturasPagadas', N'FacturasPagadas', N'ID')")
        ' This is the first row in a new identity table, so its ID is 1.
        oDb.Execute("INSERT INTO FacturasPagadas (UUID, Emisor, Receptor, FechaFacturacion) VALUES (N'55555555-EEEE-4000-8000-000000000001', N'EMI010101AAA', N'REC020202BBB', N'2023-05-01')")
        Dim oDao As New CLS_RecepcionPagosDAO
        Dim iPago As Integer = oDao.Insert2(Pago(301))
        ' The payment is tied to invoice ID 1 in the FacturasPagadas book, using the book's Id
        ' from eBooks.
        oDao.UpdatePagoGen(iPago, 1, CInt(oDb.Execute("SELECT Id FROM eBooks WHERE Name = N'FacturasPagadas'")), 301)
        ' The payment's related document carries the UUID that is searched below and the amount
        ' paid.
        oDb.Execute(String.Format("INSERT INTO CDETA (IDENC, UUID, ImpPagado) VALUES ({0}, N'66666666-FFFF-4000-8000-000000000001', N'1160.00')", iPago))

        Dim oFila As DataRow = Assert.Single(oDao.GetComprobantesByUUID("66666666-FFFF-4000-8000-000000000001").Rows.Cast(Of DataRow))
        ' The row combines the invoice's UUID and issuer with the document's ImpPagado, returned
        ' as ImporteAPagar.
        Assert.Equal({"55555555-EEEE-4000-8000-000000000001", "EMI010101AAA", "1160.00"}, {oFila("UUIDRelacionado"), oFila("Emisor"), oFila("ImporteAPagar")})
    End Sub
End Class

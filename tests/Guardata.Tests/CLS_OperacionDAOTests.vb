Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>Operations kept in their series' book, through CLS_OperacionDAO and CLS_SerieBAL.</summary>
Public Class CLS_OperacionDAOTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' Fixture whose database holds the OpsF table and its book for every test in this class.
    ''' </summary>
    Private ReadOnly Db As SqlServerFixture
    ''' <summary>
    ''' Series "F", read once per test instance. Its BookId ties every operation below to the OpsF
    ''' book.
    ''' </summary>
    Private ReadOnly oSerie As CLS_SerieInfo

    Public Sub New(ByVal Db As SqlServerFixture)
        Me.Db = Db
        ' xUnit builds a new instance of the class for each test while the fixture is shared, so
        ' the table, book and series are created only on the first run; a second CREATE TABLE
        ' would fail.
        If Db.Execute("SELECT COUNT(*) FROM eBooks WHERE Name = N'OpsF'") = 0 Then
            ' These columns are the ones the DAO reads and writes for an operation, with NUM_DOC
            ' as the identity key.
            Db.Execute("CREATE TABLE OpsF (NUM_DOC INT IDENTITY(1,1) PRIMARY KEY, TipoComprobante INT, NumeroControl NVARCHAR(50), CfdId INT, CfdBookId INT, UUID NVARCHAR(50), " &
                   "FolioSerie NVARCHAR(20), FolioNumber NVARCHAR(20), FechaFactura DATETIME, FormaPago NVARCHAR(10), MetodoPago NVARCHAR(10), Moneda NVARCHAR(10), Paridad DECIMAL(18,6), " &
                   "TotalImporte DECIMAL(18,6), ReceptorRfc NVARCHAR(20), IsGenerated BIT, IsCancelled BIT, IsProgramado BIT, IsPaid BIT, PaidOn DATETIME, EstadoPagado NVARCHAR(20), " &
                   "PDFFile NVARCHAR(200), FolioPolizaCXC NVARCHAR(20), FolioPolizaCancelacionCXC NVARCHAR(20), Prepago BIT, Pedido INT)")
            Db.Execute("INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'OpsF', N'OpsF', N'NUM_DOC')")
            Dim iBook As Integer = CInt(Db.Execute("SELECT Id FROM eBooks WHERE Name = N'OpsF'"))
            ' Series F starts at folio 1 with Estado 1 and is bound to the OpsF book by its Id.
            Db.Execute("INSERT INTO eduBOOK_COS_SERIES (Serie, NextFolio, Id_Libro, Estado) VALUES (N'F', 1, @Book, 1)", New SqlParameter("@Book", iBook))
        End If
        oSerie = New CLS_SerieBAL().GetSeriesBySerie("F")
    End Sub

    <Fact>
    Public Sub Insert_FoundByControlNumberFolioAndUUID_UpdatesWriteOnlyTheirFields()
        Dim oDao As New CLS_OperacionDAO
        ' Distinct values in each field, so every field can be told apart when read back.
        Dim oOp As New CLS_OperacionInfo With {.TipoComprobante = 4, .NumeroControl = "NC-1", .FolioSerie = "F", .FolioNumber = "10", .FechaFactura = New Date(2021, 3, 4),
                                               .FormaPago = "03", .MetodoPago = "PUE", .Moneda = "USD", .Paridad = 20.5D, .TotalImporte = 1160D}
        ' Receptor is already an object on a new CLS_OperacionInfo, so its RFC can be set
        ' directly.
        oOp.Receptor.RFC = "XAXX010101000"
        ' Insert gives the new NUM_DOC, and the next checks show it also writes that Id and the
        ' series' BookId back into oOp.
        Dim iId As Integer = oDao.Insert(oSerie, oOp)
        Assert.True(iId > 0)
        Assert.Equal({iId, oSerie.BookId}, {oOp.Id, oOp.BookId})
        ' GetLastOperacion finds the operation from the series name alone.
        Assert.Equal(iId, oDao.GetLastOperacion("F"))

        ' Only NumeroControl is filled in on the probe object; the series supplies the book.
        Dim oRead As CLS_OperacionInfo = oDao.GetOperacionByNumeroControl(oSerie, New CLS_OperacionInfo With {.NumeroControl = "NC-1"})
        Assert.Equal({"F", "10", "03", "PUE", "USD", "XAXX010101000"}, {oRead.FolioSerie, oRead.FolioNumber, oRead.FormaPago, oRead.MetodoPago, oRead.Moneda, oRead.Receptor.RFC})
        Assert.Equal({20.5D, 1160D}, {oRead.Paridad, oRead.TotalImporte})
        Assert.Equal(New Date(2021, 3, 4), oRead.FechaFactura)
        ' An unknown control number gives Nothing, not an empty object.
        Assert.Null(oDao.GetOperacionByNumeroControl(oSerie, New CLS_OperacionInfo With {.NumeroControl = "NC-9"}))
        ' With BookId and NumeroControl given, a first argument of 4 (the stored TipoComprobante)
        ' finds the row, while 5 does not.
        Assert.Equal(iId, oDao.GetOperacion(4, New CLS_OperacionInfo With {.BookId = oSerie.BookId, .NumeroControl = "NC-1"}).Id)
        Assert.Null(oDao.GetOperacion(5, New CLS_OperacionInfo With {.BookId = oSerie.BookId, .NumeroControl = "NC-1"}))

        oOp.UUID = "U-1"
        ' UpdateUUID returns the number of rows written, one here.
        Assert.Equal(1, oDao.UpdateUUID(oOp))
        oOp.CfdId = 7 : oOp.CfdBookId = 8
        Assert.Equal(1, oDao.UpdateOperacionComprobante(oOp))
        oOp.IsPaid = True : oOp.IsProgramado = True : oOp.PaidOn = New Date(2021, 5, 6) : oOp.EstadoPagado = "PAGADA"
        ' Neither status call returns a value. Their effect is checked after the read-back by
        ' UUID.
        oDao.UpdateStatusPagado(oOp)
        oDao.UpdateStatusPagado2(oOp)
        oOp.FolioPolizaCXC = "P-77"
        Assert.True(oDao.UpdateFolioPolizaCXC(oOp, False))
        ' The empty string argument still sets IsGenerated, as the read-back shows.
        Assert.True(oDao.UpdateStatusGenerado(oOp, String.Empty))
        ' The call takes the Id, the series name and the order number, and writes 33 into Pedido.
        Assert.Equal(1, oDao.UpdatePedidoPreFactura(iId, "F", 33))

        ' Reading by UUID "U-1" only works because UpdateUUID stored it; the checks after it show
        ' that each later update kept the earlier ones' fields.
        oRead = oDao.GetOperacionPolizaCXCByUUID(oSerie, "U-1")
        Assert.Equal({7, 8, 33}, {oRead.CfdId, oRead.CfdBookId, CInt(Db.Execute("SELECT Pedido FROM OpsF WHERE NUM_DOC = @Id", New SqlParameter("@Id", iId)))})
        Assert.Equal({True, True, True, False}, {oRead.IsPaid, oRead.IsProgramado, oRead.IsGenerated, oRead.IsCancelled})
        Assert.Equal({"PAGADA", "P-77"}, {oRead.EstadoPagado, oRead.FolioPolizaCXC})
        Assert.Equal(New Date(2021, 5, 6), oRead.PaidOn)
        ' This lookup returns the UUID as a string, and an empty string when no row has that
        ' folio.
        Assert.Equal("U-1", oDao.getOperacionByFolioNumber(oSerie, "10"))
        Assert.Equal("", oDao.getOperacionByFolioNumber(oSerie, "11"))
        Assert.Equal(iId, oDao.GetOperacionPolizaCXCByFolioNumber(oSerie, "10").Id)
        ' A 0 first argument with the operation Id as the third still finds the row.
        Assert.Equal(iId, oDao.GetOperacionByComprobante(oSerie, 0, iId).Id)
        Assert.Equal(iId, oDao.GetOperacion(oSerie, New CLS_OperacionInfo With {.Id = iId}).Id)

        ' Update rewrites the whole record from oRead and returns its Id.
        oRead.TotalImporte = 99D : oRead.IsCancelled = True
        Assert.Equal(iId, oDao.Update(oRead))
        Assert.Equal(99D, oDao.GetOperacion(oSerie, oRead).TotalImporte)
        Assert.True(oDao.GetOperacion(oSerie, oRead).IsCancelled)
        ' The prepago flag is set from a CLS_ComprobanteInfo whose OperationId holds the NUM_DOC.
        Assert.Equal(1, oDao.UpdatePrepagoTEMP(oSerie, New CLS_ComprobanteInfo With {.OperationId = iId}))
        Assert.True(CBool(Db.Execute("SELECT Prepago FROM OpsF WHERE NUM_DOC = @Id", New SqlParameter("@Id", iId))))
    End Sub

    <Fact>
    Public Sub GetOperacionByComprobantePago_FollowsThePaymentsOperation_AlterObservacionesAddsTheColumnOnce()
        Dim oDao As New CLS_OperacionDAO
        ' Only the control number and folio are set; the rest keeps its defaults.
        Dim iId As Integer = oDao.Insert(oSerie, New CLS_OperacionInfo With {.NumeroControl = "NC-P", .FolioNumber = "20"})
        ' The complement points at the operation through OperacionId and OperacionBookId.
        Dim iPago As Integer = CInt(Db.Execute("INSERT INTO ComplementosPagos (Version, OperacionId, OperacionBookId) VALUES (N'1.0', @Op, @Book); SELECT CAST(SCOPE_IDENTITY() AS INT)",
                                               New SqlParameter("@Op", iId), New SqlParameter("@Book", oSerie.BookId)))
        ' The complement's Id is passed as text and followed through to its operation, whose folio
        ' is "20".
        Assert.Equal("20", oDao.GetOperacionByComprobantePago(iPago.ToString).FolioNumber)
        ' The next Id has no complement row, so the result is Nothing.
        Assert.Null(oDao.GetOperacionByComprobantePago((iPago + 1).ToString))

        ' The first call adds the Observaciones column (1); the second finds it present and
        ' returns 0.
        Assert.Equal(1, oDao.AlterObservacionesPagos())
        Assert.Equal(0, oDao.AlterObservacionesPagos())
        Assert.Equal(1, CInt(Db.Execute("SELECT COUNT(*) FROM information_schema.Columns WHERE TABLE_NAME = 'ComplementosPagosPago' AND COLUMN_NAME = 'Observaciones'")))
    End Sub
End Class

Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>Document kinds of the eFact_OperType book through CLS_TipoComprobanteDAO.</summary>
Public Class CLS_TipoComprobanteDAOTests
    Implements IClassFixture(Of SqlServerFixture)

    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub Insert_ReadsBackByDescription_UpdateChangesIt_FindByFiltersOnSetFields()
        Dim oDao As New CLS_TipoComprobanteDAO
        Dim oTipo As New CLS_TipoComprobanteInfo With {.Descripcion = "Honorarios", .TipoCfd = TypeCFD.Ingreso, .CFDDirection = CLS_ComprobanteInfo.eCFDDirection.FacturasRecibidas,
                                                       .IsRetencion = True, .TipoOperacion = TipoOperacion.Factura}
        ' Insert returns the new row's id; the test keeps it on the object so the later Update
        ' targets the same row.
        oTipo.Id = oDao.Insert(oTipo)

        ' Reads the kind back by its description; each mapped field set above must survive the
        ' round trip.
        Dim oRead As CLS_TipoComprobanteInfo = oDao.GetTipoComprobanteByDescription("Honorarios")
        Assert.Equal(oTipo.Id, oRead.Id)
        Assert.Equal(TypeCFD.Ingreso, oRead.TipoCfd)
        Assert.Equal(CLS_ComprobanteInfo.eCFDDirection.FacturasRecibidas, oRead.CFDDirection)
        Assert.Equal(TipoOperacion.Factura, oRead.TipoOperacion)
        Assert.True(oRead.IsRetencion)
        ' A description with an embedded quote that matches no row gives Nothing, not an empty
        ' object or an exception.
        Assert.Null(oDao.GetTipoComprobanteByDescription("O'Neil"))

        oTipo.Descripcion = "Honorarios y Arrendamiento"
        oTipo.TipoCfd = TypeCFD.Egreso
        ' Update reports one affected row. The read by the new description then sees the changed
        ' TipoCfd.
        Assert.Equal(1, oDao.Update(oTipo))
        Assert.Equal(TypeCFD.Egreso, oDao.GetTipoComprobanteByDescription("Honorarios y Arrendamiento").TipoCfd)
        ' The old description no longer finds the row, so Update rewrote the description in place
        ' rather than adding a copy.
        Assert.Null(oDao.GetTipoComprobanteByDescription("Honorarios"))

        ' FindBy matches on the fields set in the filter: description, TipoCfd and direction
        ' together pick out this row alone.
        Assert.Equal({oTipo.Id}, oDao.FindBy(New CLS_TipoComprobanteInfo With {.Descripcion = "Honorarios y Arrendamiento", .TipoCfd = TypeCFD.Egreso,
                                                                       .CFDDirection = CLS_ComprobanteInfo.eCFDDirection.FacturasRecibidas}).Select(Function(t) t.Id))
        ' When no row matches, FindBy returns Nothing rather than an empty list. Here the
        ' description matches but the direction does not.
        Assert.Null(oDao.FindBy(New CLS_TipoComprobanteInfo With {.Descripcion = "Honorarios y Arrendamiento", .CFDDirection = CLS_ComprobanteInfo.eCFDDirection.RecibosEmitidos}))
        ' Likewise a matching description with a different TipoCfd finds nothing, so every set
        ' field takes part in the filter.
        Assert.Null(oDao.FindBy(New CLS_TipoComprobanteInfo With {.Descripcion = "Honorarios y Arrendamiento", .TipoCfd = TypeCFD.Traslado}))
        ' This received-invoice retention kind is not among the kinds listed for issuing.
        Assert.DoesNotContain(oTipo.Id, oDao.GetTiposComprobanteParaEmision().Select(Function(t) t.Id))
    End Sub

    <Fact>
    Public Sub VerifyDefaultCFDTypes_AddsEachDefaultKindOnce_TheCxcPaymentKindGetsTheReport()
        Dim oDao As New CLS_TipoComprobanteDAO
        oDao.VerifyDefaultCFDTypes()
        ' A second run must add nothing, as the single-match check for each default below shows.
        oDao.VerifyDefaultCFDTypes()

        Dim lDefaults As String() = {"FacturasEmitidas", "FacturasEmitidas Notas de Credito", "FacturasRecibidas", "FacturasRecibidas Retencion", "Traslado e Ingresos",
                                     "Pagos y Complementos CXC", "Pagos y Complementos CXP", "Anticipos de Clientes"}
        Dim lTipos As List(Of CLS_TipoComprobanteInfo) = oDao.GetTiposComprobante()
        ' Each of the eight default descriptions appears exactly once after the two runs.
        Assert.All(lDefaults, Sub(d) Assert.Single(lTipos, Function(t) t.Descripcion = d))
        ' The payment operation kind resolves to the CXC payments default.
        Dim oPago As CLS_TipoComprobanteInfo = oDao.GetTipoComprobante(TipoOperacion.Pago)
        ' Only that CXC kind carries the report name and its type.
        Assert.Equal({"Pagos y Complementos CXC", "ReporteFacturas.rpt", ".rpt"}, {oPago.Descripcion, oPago.ReportName, oPago.ReportType})
        ' The CXP payments kind reads back with an empty string as its report name, not Nothing.
        Assert.Equal("", oDao.GetTipoComprobanteByDescription("Pagos y Complementos CXP").ReportName)

        ' The CXC kind is there without its report and an earlier default kind is added again: the report still goes to the CXC kind.
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM eFact_OperType WHERE VC001 = 'FacturasRecibidas'", oDao.ConnectionString)
        ' VC001 is the column matched against the description and VC028 is the column cleared
        ' here. The ReportName check after the rerun reads the value restored in it.
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("UPDATE eFact_OperType SET VC028 = NULL WHERE VC001 = 'Pagos y Complementos CXC'", oDao.ConnectionString)
        ' The rerun re-adds the deleted default and restores the CXC report. The next two checks
        ' show the report lands on the CXC kind and not on the freshly re-added one.
        oDao.VerifyDefaultCFDTypes()
        Assert.Equal("ReporteFacturas.rpt", oDao.GetTipoComprobanteByDescription("Pagos y Complementos CXC").ReportName)
        Assert.Equal("", oDao.GetTipoComprobanteByDescription("FacturasRecibidas").ReportName)
    End Sub
    <Fact>
    Public Sub GetTipoComprobanteInATransaction_AndGetReciboNet_ReadTheirKind()
        Dim oDao As New CLS_TipoComprobanteDAO
        ' The defaults are loaded first so that the payment kind exists for the transactional
        ' lookup below.
        oDao.VerifyDefaultCFDTypes()
        Dim iId As Integer = oDao.Insert(New CLS_TipoComprobanteInfo With {.Descripcion = "Recibos Netpool", .TipoCfd = TypeCFD.Egreso, .TipoOperacion = TipoOperacion.Traslado})
        ' The recibo-net lookup returns the kind inserted with the "Recibos Netpool" description.
        Assert.Equal(iId, oDao.GetReciboNetTipoComprobante().Id)
        Using oTransaction As New LORVAVEX.PROCNASA.DataAccess.CLS_SqlCommandWithTransaction(oDao.ConnectionString)
            ' The overload taking an open transaction reads through it and finds the CXC payments
            ' default.
            Assert.Equal("Pagos y Complementos CXC", oDao.GetTipoComprobante(TipoOperacion.Pago, oTransaction).Descripcion)
            ' With no kind stored for operation value 9, the lookup returns Nothing rather than
            ' throwing.
            Assert.Null(oDao.GetTipoComprobante(CType(9, TipoOperacion), oTransaction))
        End Using
    End Sub
End Class

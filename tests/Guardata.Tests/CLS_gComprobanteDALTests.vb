Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>An invoice's header (gComprobanteENC) with its concept lines (gComprobanteDET), linked to its gMaestra row.</summary>
Public Class CLS_gComprobanteDALTests
    Implements IClassFixture(Of SqlServerFixture)

    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    Private Shared Function Comprobante(ByVal IdgMaestra As Integer) As CLS_gComprobanteInfo
        ' Subtotal 200 plus Iva 32 gives the Total of 232.
        Dim oInfo As New CLS_gComprobanteInfo With {.IdgMaestra = IdgMaestra, .UUID = "22222222-BBBB-4000-8000-00000000000" & IdgMaestra, .Serie = "B", .Folio = "7",
            .FechaTimbrado = New Date(2023, 6, 1, 9, 0, 0), .EmisorRFC = "AAA010101AAA", .ReceptorRFC = "XEXX010101000", .Subtotal = 200, .Iva = 32, .Total = 232}
        ' The line's 2 × 100 = 200 matches the subtotal, and NoIdentificacion is left unset so the
        ' read-back default can be checked.
        oInfo.Detalle.Add(New CLS_gComprobanteDetalleInfo With {.Descripcion = "Servicio", .Cantidad = 2, .valorUnitario = 100, .Importe = 200, .Tras_Impuesto = "002", .Tras_Importe = 32})
        Return oInfo
    End Function

    <Fact>
    Public Sub Insert_HeaderAndLinesReadBackByIdgMaestra()
        Dim oDal As New CLS_gComprobanteDAL
        Dim iId As Integer = oDal.Insert(Comprobante(1))
        Assert.True(iId > 0)

        ' GetEntityObject takes the IdgMaestra (1 here), not the invoice id, and returns the
        ' header with its lines.
        Dim oRead As CLS_gComprobanteInfo = oDal.GetEntityObject(1)
        Assert.Equal(iId, oRead.Id)
        Assert.Equal("22222222-BBBB-4000-8000-000000000001", oRead.UUID)
        Assert.Equal(New Date(2023, 6, 1, 9, 0, 0), oRead.FechaTimbrado)
        Assert.Equal(232.0, oRead.Total)
        Assert.Equal("XEXX010101000", oRead.ReceptorRFC)
        Dim oLinea As CLS_gComprobanteDetalleInfo = Assert.Single(oRead.Detalle)
        ' The line points back to the header through ComprobanteId, which equals the id Insert
        ' returned.
        Assert.Equal(iId, oLinea.ComprobanteId)
        Assert.Equal("Servicio", oLinea.Descripcion)
        ' The unset product code reads back as "SIN IDENTIFICACION".
        Assert.Equal("SIN IDENTIFICACION", oLinea.NoIdentificacion)
        Assert.Equal(2.0, oLinea.Cantidad)
        Assert.Equal(32D, oLinea.Tras_Importe)
        ' No header exists for IdgMaestra 999, so the lookup gives Nothing.
        Assert.Null(oDal.GetEntityObject(999))
    End Sub

    <Fact>
    Public Sub Update_RewritesHeaderAndReplacesLines()
        Dim oDal As New CLS_gComprobanteDAL
        Dim oInfo As CLS_gComprobanteInfo = Comprobante(2)
        oInfo.Id = oDal.Insert(oInfo)
        oInfo.Total = 464
        oInfo.Detalle(0).Descripcion = "Servicio corregido"
        oInfo.Detalle.Add(New CLS_gComprobanteDetalleInfo With {.Descripcion = "Flete", .Cantidad = 1, .Importe = 200})

        ' Update returns 1 for the header while it also rewrites the lines.
        Assert.Equal(1, oDal.Update(oInfo))
        ' GetEntityObjects with an id reads one invoice by its own id, unlike GetEntityObject,
        ' which takes the IdgMaestra.
        Dim oRead As CLS_gComprobanteInfo = oDal.GetEntityObjects(oInfo.Id)
        Assert.Equal(464.0, oRead.Total)
        ' The lines come back as the edited first line followed by the added one, in that order,
        ' so Update replaced the line set rather than only editing the existing line.
        Assert.Equal({"Servicio corregido", "Flete"}, oRead.Detalle.Select(Function(d) d.Descripcion).ToArray)
    End Sub

    <Fact>
    Public Sub LoadedAndSavedAgain_TheLinesKeepTheirIvaAndIeps()
        Dim oDal As New CLS_gComprobanteDAL
        Dim oInfo As CLS_gComprobanteInfo = Comprobante(3)
        oInfo.Detalle(0).Tras_Iva = 32
        oInfo.Detalle(0).Tras_IEPS = 8
        ' The id from Insert feeds straight into the read, so oRead is the stored copy and not the
        ' object built above.
        Dim oRead As CLS_gComprobanteInfo = oDal.GetEntityObjects(oDal.Insert(oInfo))
        ' Saving the loaded copy must not lose the tax amounts that the load put on the line.
        oDal.Update(oRead)
        Dim oLinea As CLS_gComprobanteDetalleInfo = Assert.Single(oDal.GetEntityObjects(oRead.Id).Detalle)
        Assert.Equal({32D, 8D}, {oLinea.Tras_Iva, oLinea.Tras_IEPS})
    End Sub

    ' CLS_gComprobanteBAL.Save(gComprobanteInfo, Transaction) updates an invoice that has an Id through this overload.
    <Fact>
    Public Sub Update_InACallersTransaction_RewritesTheInvoiceInPlace()
        Dim oDal As New CLS_gComprobanteDAL
        Dim oInfo As CLS_gComprobanteInfo = Comprobante(4)
        oInfo.Id = oDal.Insert(oInfo)
        oInfo.Total = 464
        Using oTran As New CLS_SqlCommandWithTransaction(oDal.ConnectionString)
            ' The transactional overload reports one updated header.
            Assert.Equal(1, oDal.Update(oInfo, oTran))
            oTran.CommitTransaction()
        End Using
        ' The parameterless overload returns every invoice; the filter on IdgMaestra 4 picks this
        ' one.
        Dim oRead As CLS_gComprobanteInfo = Assert.Single(oDal.GetEntityObjects().Where(Function(c) c.IdgMaestra = 4))
        Assert.Equal(464.0, oRead.Total)
        ' Updating inside the caller's transaction still leaves exactly one line, with none
        ' duplicated.
        Assert.Single(oRead.Detalle)
    End Sub
End Class

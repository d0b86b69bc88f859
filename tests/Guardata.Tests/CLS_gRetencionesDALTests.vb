Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>The withheld-taxes book (gRetenciones) through its data-layer class.</summary>
Public Class CLS_gRetencionesDALTests
    Implements IClassFixture(Of SqlServerFixture)

    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub Insert_ReadsBack_UpdateChangesIt_DeleteRemovesIt()
        Dim oDal As New CLS_gRetencionesDAL
        ' The D suffix makes the amount a Decimal, so it is compared exactly when read back.
        Dim iId As Integer = oDal.Insert(New CLS_gRetencionesInfo With {.IdComprobante = 7, .Clave_Impuesto = "002", .impuesto = "IVA", .importe = 16.5D})
        Dim oRead As CLS_gRetencionesInfo = oDal.GetEntityObjects(iId)
        Assert.Equal(iId, oRead.Id)
        Assert.Equal(7, oRead.IdComprobante)
        Assert.Equal("002", oRead.Clave_Impuesto)
        Assert.Equal("IVA", oRead.impuesto)
        Assert.Equal(16.5D, oRead.importe)

        oRead.impuesto = "ISR"
        oRead.importe = 10.25D
        Assert.Equal(1, oDal.Update(oRead))
        ' This overload takes a filter clause and a connection string and returns a single object.
        Dim oUpdated As CLS_gRetencionesInfo = oDal.GetEntityObjects("IdComprobante = 7", oDal.ConnectionString)
        Assert.Equal("ISR", oUpdated.impuesto)
        Assert.Equal(10.25D, oUpdated.importe)

        ' After Delete, the look-up by Id gives Nothing.
        oDal.Delete(iId)
        Assert.Null(oDal.GetEntityObjects(iId))
    End Sub
End Class

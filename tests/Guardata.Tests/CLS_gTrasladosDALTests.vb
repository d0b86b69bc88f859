Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>The transferred-taxes book (gTraslados) through its data-layer class.</summary>
Public Class CLS_gTrasladosDALTests
    Implements IClassFixture(Of SqlServerFixture)

    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub Insert_ReadsBack_UpdateChangesIt_DeleteRemovesIt()
        Dim oDal As New CLS_gTrasladosDAL
        ' TipoFactor "Tasa" with a rate of 0.16 and an amount of 160 are all checked on read-back.
        Dim iId As Integer = oDal.Insert(New CLS_gTrasladosInfo With {.IdComprobante = 9, .Clave_Impuesto = "002", .impuesto = "IVA", .TipoFactor = "Tasa", .tasa = 0.16D, .importe = 160D})
        Dim oRead As CLS_gTrasladosInfo = oDal.GetEntityObjects(iId)
        Assert.Equal(iId, oRead.Id)
        Assert.Equal(9, oRead.IdComprobante)
        Assert.Equal("002", oRead.Clave_Impuesto)
        Assert.Equal("IVA", oRead.impuesto)
        Assert.Equal("Tasa", oRead.TipoFactor)
        Assert.Equal(0.16D, oRead.tasa)
        Assert.Equal(160D, oRead.importe)

        oRead.TipoFactor = "Exento"
        ' A rate of zero must be stored and read back as 0, not left as the old 0.16.
        oRead.tasa = 0D
        Assert.Equal(1, oDal.Update(oRead))
        ' The filter clause selects the row by its voucher id, 9, which no other test here uses.
        Dim oUpdated As CLS_gTrasladosInfo = oDal.GetEntityObjects("IdComprobante = 9", oDal.ConnectionString)
        Assert.Equal("Exento", oUpdated.TipoFactor)
        Assert.Equal(0D, oUpdated.tasa)

        oDal.Delete(iId)
        Assert.Null(oDal.GetEntityObjects(iId))
    End Sub

    <Fact>
    Public Sub FilteredLookupOnAnotherConnection_FindsTheRow_DeleteCountsIt()
        Dim oDal As New CLS_gTrasladosDAL
        ' Only the voucher id and the tax name are set.
        Dim iId As Integer = oDal.Insert(New CLS_gTrasladosInfo With {.IdComprobante = 19, .impuesto = "IVA"})
        ' Builds a connection string that is the same except that it names the catalog OtraBase.
        Dim sOtraBase As String = New SqlClient.SqlConnectionStringBuilder(oDal.ConnectionString) With {.InitialCatalog = "OtraBase"}.ConnectionString
        ' The DAL is set to OtraBase, yet the look-up finds the row. This shows that the
        ' connection string passed as the second argument decides where the filtered read goes.
        Assert.Equal(iId, New CLS_gTrasladosDAL With {.ConnectionString = sOtraBase}.GetEntityObjects("IdComprobante = 19", oDal.ConnectionString).Id)
        ' Delete returns the number of rows it removed: 1.
        Assert.Equal(1, oDal.Delete(iId))
    End Sub
End Class

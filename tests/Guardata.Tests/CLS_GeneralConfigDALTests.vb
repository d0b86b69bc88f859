Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>The settings record of the gGeneralConfig book through CLS_GeneralConfigDAL.</summary>
Public Class CLS_GeneralConfigDALTests
    Implements IClassFixture(Of SqlServerFixture)

    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub Insert_FillsTheEmptyBook_ReadsBack_UpdateChangesIt_DeleteEmptiesIt()
        Dim oDal As New CLS_GeneralConfigDAL
        ' The test expects the book to hold no settings record at first, and reading it then gives
        ' Nothing.
        Assert.True(oDal.IsGeneralConfigEmpty())
        Assert.Null(oDal.GetEntityObjects())

        ' MostrarImpuestosSum, AutoImportSupplier, AutoImportProducts and
        ' AutoImportTrabajadorProducts are left unset here.
        Dim oConfig As New CLS_GeneralConfigInfo With {.ImportErrorPath = "C:\e", .ImportProcesedPath = "C:\p", .ImportXmlPath = "C:\x", .CtaIvaXPagar = "1180",
            .CtaIvaXCobrar = "2170", .TipoFecha = "Emision", .MostrarImpuestos = True, .MostrarImpuestosDet = True, .ImportSource = 2, .AutoImportClient = True,
            .AutoImportSupplierProducts = True, .ImportarEspirit = True, .IDProyEspirit = "P7", .ExportNameFormat = "{RFC}", .ValidarEstatusSAT = True, .LayoutToUse = 3, .TipoMigracion = 1}
        oConfig.Id = oDal.Insert(oConfig)
        Assert.False(oDal.IsGeneralConfigEmpty())

        Dim oRead As CLS_GeneralConfigInfo = oDal.GetEntityObjects()
        Assert.Equal({"C:\e", "C:\p", "C:\x", "1180", "2170", "Emision", "P7", "{RFC}"},
                     {oRead.ImportErrorPath, oRead.ImportProcesedPath, oRead.ImportXmlPath, oRead.CtaIvaXPagar, oRead.CtaIvaXCobrar, oRead.TipoFecha, oRead.IDProyEspirit, oRead.ExportNameFormat})
        Assert.Equal({oConfig.Id, 2, 3, 1}, {oRead.Id, oRead.ImportSource, oRead.LayoutToUse, oRead.TipoMigracion})
        ' The four flags left unset read back as False, and each one that was set reads back as
        ' True.
        Assert.Equal({True, False, True, True, False, False, True, False, True, True},
                     {oRead.MostrarImpuestos, oRead.MostrarImpuestosSum, oRead.MostrarImpuestosDet, oRead.AutoImportClient, oRead.AutoImportSupplier,
                      oRead.AutoImportProducts, oRead.AutoImportSupplierProducts, oRead.AutoImportTrabajadorProducts, oRead.ImportarEspirit, oRead.ValidarEstatusSAT})

        oRead.ImportXmlPath = "D:\x"
        oRead.MostrarImpuestos = False
        oRead.MostrarImpuestosSum = True
        ' The update rewrites the single record, changing one path and swapping two flags.
        Assert.Equal(1, oDal.Update(oRead))
        Dim oUpdated As CLS_GeneralConfigInfo = oDal.GetEntityObjects()
        Assert.Equal("D:\x", oUpdated.ImportXmlPath)
        Assert.False(oUpdated.MostrarImpuestos)
        Assert.True(oUpdated.MostrarImpuestosSum)

        ' Deleting the record by Id leaves the book empty again.
        oDal.Delete(oConfig.Id)
        Assert.True(oDal.IsGeneralConfigEmpty())
    End Sub
End Class

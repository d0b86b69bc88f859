Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>CLS_BitacoraBAL and CLS_GeneralConfigBAL over their data-layer classes.</summary>
Public Class CLS_BitacoraBALTests
    Implements IClassFixture(Of SqlServerFixture)

    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub Save_InsertsANewEntry_ThenUpdatesIt()
        Dim oBal As New CLS_BitacoraBAL
        Dim oInfo As New CLS_BitacoraInfo With {.FileName = "a.xml", .Message = "Importado", .Evento = "Importar"}
        ' Saving an entry whose Id is still 0 inserts it and returns the new Id.
        oInfo.Id = oBal.Save(oInfo)
        Assert.True(oInfo.Id > 0)
        oInfo.Message = "Rechazado"
        ' Saving it again with that Id updates it and returns the same Id.
        Assert.Equal(oInfo.Id, oBal.Save(oInfo))
        Dim oRead As CLS_BitacoraInfo = New CLS_BitacoraDAL().GetEntityObjects(oInfo.Id)
        Assert.Equal({"a.xml", "Rechazado"}, {oRead.FileName, oRead.Message})
    End Sub

    <Fact>
    Public Sub GetGeneralConfig_ReadsTheSettingsRecord()
        Dim oBal As New CLS_GeneralConfigBAL
        ' With no settings row yet, the result is Nothing.
        Assert.Null(oBal.GetGeneralConfig())
        ' The settings record is written straight through the DAL, and the BAL then reads it back.
        Dim Id As Integer = New CLS_GeneralConfigDAL().Insert(New CLS_GeneralConfigInfo With {.ImportErrorPath = "C:\errores"})
        Dim oRead As CLS_GeneralConfigInfo = oBal.GetGeneralConfig()
        Assert.Equal(Id, oRead.Id)
        Assert.Equal("C:\errores", oRead.ImportErrorPath)
    End Sub
End Class

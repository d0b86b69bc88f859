Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer

''' <summary>Groups of vouchers: a project not kept on this machine goes to the licence service, which refuses; months by number and name.</summary>
Public Class CLS_GruposComprobantesBALTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly oDb As SqlServerFixture

    Public Sub New(ByVal Db As SqlServerFixture)
        oDb = Db
    End Sub

    <Fact>
    Public Sub ObtenerGrupoUUIDByUUID_UnknownProject_LicenceServiceRefuses()
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() New CLS_GruposComprobantesBAL().ObtenerGrupoUUIDByUUID(0, "Grupo", "Desc", New List(Of String) From {"A1"}, 5))
        Assert.Contains("licencias rechazó el proyecto 5", ex.Message)
        Assert.Equal(0, CInt(oDb.Execute("SELECT COUNT(*) FROM gGruposNombres")))
    End Sub

    <Fact>
    Public Sub GetNombreMes_GetNumeroMes_RoundTrip()
        Dim oBAL As New CLS_GruposComprobantesBAL
        Assert.Equal("Marzo", oBAL.GetNombreMes("3"))
        Assert.Equal(12, oBAL.GetNumeroMes(oBAL.GetNombreMes("12")))
        Assert.Equal("", oBAL.GetNombreMes("13"))
        Assert.Equal(0, oBAL.GetNumeroMes("Marzzo"))
    End Sub
End Class

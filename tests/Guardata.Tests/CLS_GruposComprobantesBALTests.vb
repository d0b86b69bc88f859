Imports System.Xml.Serialization
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.EntityObjects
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
        ' Project 5 is not in any local projects file, so the request goes to the licence service.
        ' The refusal comes back as an exception naming the project.
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() New CLS_GruposComprobantesBAL().ObtenerGrupoUUIDByUUID(0, "Grupo", "Desc", New List(Of String) From {"A1"}, 5))
        Assert.Contains("licencias rechazó el proyecto 5", ex.Message)
        ' The refused request leaves no group name saved.
        Assert.Equal(0, CInt(oDb.Execute("SELECT COUNT(*) FROM gGruposNombres")))
    End Sub

    ' The messages of requests that save nothing: no project, no vouchers, a voucher not in gMaestra (project kept in projects.xml beside the program).
    <Fact>
    Public Sub ObtenerGrupoUUIDByUUID_NoProject_NoVouchers_VoucherNotFound()
        Dim oBAL As New CLS_GruposComprobantesBAL
        ' A project Id of 0 is answered with a message string rather than an exception.
        Assert.Equal("No se indicó un proyecto de GuarData.", oBAL.ObtenerGrupoUUIDByUUID(0, "Grupo", "Desc", New List(Of String) From {"A1"}, 0))
        Dim oCfg = LORVAVEX.PROCNASA.GLOBAL.CONFIG
        ' The projects file is written next to the running program under the name
        ' CLS_Project.FileName.
        Dim sFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, CLS_Project.FileName)
        Using oFile = IO.File.Create(sFile)
            ' Project 3 points at the test's own database, taken from the global configuration.
            Call New XmlSerializer(GetType(List(Of CLS_ProjectInfo))).Serialize(oFile, New List(Of CLS_ProjectInfo) From {
                New CLS_ProjectInfo With {.Id = 3, .EbookServer = oCfg.Server, .EbookUser = oCfg.Username, .EbookPassword = oCfg.Password, .EbookDatabase = oCfg.DbSystem}})
        End Using
        Try
            Assert.Equal("El grupo no tiene comprobantes.", oBAL.ObtenerGrupoUUIDByUUID(0, "Grupo", "Desc", New List(Of String), 3))
            ' The message names the UUID that was not found.
            Assert.Equal("No se encontró en GuarData el comprobante con UUID XYZ", oBAL.ObtenerGrupoUUIDByUUID(0, "Grupo", "Desc", New List(Of String) From {"XYZ"}, 3))
        Finally
            ' The file is deleted in Finally so it does not outlive the test, even when an
            ' assertion fails.
            IO.File.Delete(sFile)
        End Try
    End Sub

    <Fact>
    Public Sub GetNombreMes_GetNumeroMes_RoundTrip()
        Dim oBAL As New CLS_GruposComprobantesBAL
        Assert.Equal("Marzo", oBAL.GetNombreMes("3"))
        Assert.Equal(12, oBAL.GetNumeroMes(oBAL.GetNombreMes("12")))
        ' A month number outside 1 to 12 gives an empty name.
        Assert.Equal("", oBAL.GetNombreMes("13"))
        ' A name that matches no month gives 0.
        Assert.Equal(0, oBAL.GetNumeroMes("Marzzo"))
    End Sub
End Class

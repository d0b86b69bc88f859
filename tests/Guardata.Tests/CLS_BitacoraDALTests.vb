Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>Log entries of the gBitacora book through CLS_BitacoraDAL.</summary>
Public Class CLS_BitacoraDALTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly oDb As SqlServerFixture

    Public Sub New(ByVal Db As SqlServerFixture)
        oDb = Db
    End Sub

    <Fact>
    Public Sub Insert_StampsTheEventNow_ReadsBackByIdAndYear_UpdateKeepsTheDates()
        Dim oDal As New CLS_BitacoraDAL
        ' FechaDeEvento is given a past date that the insert does not keep.
        Dim oEntrada As New CLS_BitacoraInfo With {.FileName = "a.xml", .FullFileName = "C:\x\a.xml", .IdgMaestra = 7, .Message = "Importado", .XML = "<a/>",
                                                   .Origen = "CLI", .Usuario = "ADM", .Evento = "Importar", .SolicitudId = 3, .FechaDeEvento = New Date(2001, 1, 1)}
        oEntrada.Id = oDal.Insert(oEntrada)

        Dim oRead As CLS_BitacoraInfo = oDal.GetEntityObjects(oEntrada.Id)
        Assert.Equal({"a.xml", "C:\x\a.xml", "Importado", "<a/>", "CLI", "ADM", "Importar"}, {oRead.FileName, oRead.FullFileName, oRead.Message, oRead.XML, oRead.Origen, oRead.Usuario, oRead.Evento})
        Assert.Equal({oEntrada.Id, 7, 3}, {oRead.Id, oRead.IdgMaestra, oRead.SolicitudId})
        ' Both dates are stamped with the current day when the entry is inserted.
        Assert.Equal(Date.Today, oRead.FechaDeEvento.Date)
        Assert.Equal(Date.Today, oRead.FechaImportacion.Date)
        Assert.Contains(oEntrada.Id, oDal.GetEntityObjectsByAño(Date.Today.Year).Select(Function(b) b.Id))
        ' The past year matches nothing, so the result is Nothing rather than an empty list. This
        ' also shows the supplied date was not stored.
        Assert.Null(oDal.GetEntityObjectsByAño(2001))

        oEntrada.Message = "Reimportado"
        Assert.Equal(1, oDal.Update(oEntrada))
        Dim oUpdated As CLS_BitacoraInfo = oDal.GetEntityObjects(oEntrada.Id)
        Assert.Equal("Reimportado", oUpdated.Message)
        ' Update leaves the event date as it was stamped on insert.
        Assert.Equal(oRead.FechaDeEvento, oUpdated.FechaDeEvento)
    End Sub

    <Fact>
    Public Sub Delete_RemovesAnEntryButNotALockedOne()
        Dim oDal As New CLS_BitacoraDAL
        Dim iLibre As Integer = oDal.Insert(New CLS_BitacoraInfo With {.Evento = "Libre"})
        Dim iBloqueada As Integer = oDal.Insert(New CLS_BitacoraInfo With {.Evento = "Bloqueada"})
        ' The lock flag is set directly, keyed by IdgBitacora.
        oDb.Execute("UPDATE gBitacora SET Bloqueado = 1 WHERE IdgBitacora = @Id", New SqlParameter("@Id", iBloqueada))

        oDal.Delete(iLibre)
        ' Deleting a locked entry neither removes it nor throws.
        oDal.Delete(iBloqueada)
        Assert.Null(oDal.GetEntityObjects(iLibre))
        Assert.Equal("Bloqueada", oDal.GetEntityObjects(iBloqueada).Evento)
    End Sub
End Class

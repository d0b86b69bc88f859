Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>Groupings of the gAgrupaciones book through CLS_AgrupacionesDAL.</summary>
Public Class CLS_AgrupacionesDALTests
    Implements IClassFixture(Of SqlServerFixture)

    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub Insert_ReadsBack_UpdateChangesIt_EachOnAFreshInstance()
        ' Every property is set so that each one can be checked after the read.
        Dim oGrupo As New CLS_AgrupacionesInfo With {.Nombre = "Gastos Sin Clasificar", .Descripcion = "Pendientes", .ParentId = 4, .PrintFormaName = "F1",
                                                     .Origen = "PRO", .TipoComprobante = "I", .IsDefault = True}
        ' Insert, read and update each use their own instance, so no state has to carry over
        ' between DAL objects.
        oGrupo.Id = New CLS_AgrupacionesDAL().Insert(oGrupo)
        ' Insert returns the new Id, which is never 0 for a saved row.
        Assert.NotEqual(0, oGrupo.Id)

        Dim oDal As New CLS_AgrupacionesDAL
        Dim oRead As CLS_AgrupacionesInfo = oDal.GetEntityObjects(oGrupo.Id)
        Assert.Equal({"Gastos Sin Clasificar", "Pendientes", "F1", "PRO", "I"}, {oRead.Nombre, oRead.Descripcion, oRead.PrintFormaName, oRead.Origen, oRead.TipoComprobante})
        Assert.Equal(4, oRead.ParentId)
        Assert.True(oRead.IsDefault)

        oGrupo.Descripcion = "Revisados"
        oGrupo.IsDefault = False
        Assert.Equal(1, New CLS_AgrupacionesDAL().Update(oGrupo))
        oRead = oDal.GetEntityObjects(oGrupo.Id)
        Assert.Equal("Revisados", oRead.Descripcion)
        Assert.False(oRead.IsDefault)
        ' The parameterless GetEntityObjects lists every grouping, the updated one among them.
        Assert.Contains(oGrupo.Id, oDal.GetEntityObjects().Select(Function(a) a.Id))
    End Sub

    <Fact>
    Public Sub Lookups_SinClasificarBySuffix_DefaultByExactValues_DefaultsAndProveedores()
        Dim oDal As New CLS_AgrupacionesDAL
        oDal.GetEntityObjects()
        Dim iSin As Integer = oDal.Insert(New CLS_AgrupacionesInfo With {.Nombre = "Ingresos Sin Clasificar", .Origen = "CLI", .TipoComprobante = "E", .IsDefault = True})
        Dim iOtro As Integer = oDal.Insert(New CLS_AgrupacionesInfo With {.Nombre = "Compras", .Origen = "PRO", .TipoComprobante = "E"})

        ' The lookup matches the name suffix Sin Clasificar within origin and voucher type. Here
        ' "Ingresos Sin Clasificar" is found for CLI/E.
        Assert.Equal(iSin, oDal.GetAgrupacionSinClasificar("CLI", "E").Id)
        ' For PRO/E the only row is Compras; the other Sin Clasificar grouping in this class is
        ' PRO/I, so the result is Nothing.
        Assert.Null(oDal.GetAgrupacionSinClasificar("PRO", "E"))
        ' VerificaAgrupacionDefault matches the exact name and returns its Id.
        Assert.Equal(iOtro, oDal.VerificaAgrupacionDefault("PRO", "E", "Compras"))
        ' The suffix on its own is not an exact name, so the result is 0.
        Assert.Equal(0, oDal.VerificaAgrupacionDefault("PRO", "E", "Sin Clasificar"))
        ' The defaults list holds IsDefault rows, so the CLI grouping is in it and Compras is not.
        Assert.Contains(iSin, oDal.GetAgreupacionesDefault().Select(Function(a) a.Id))
        Assert.DoesNotContain(iOtro, oDal.GetAgreupacionesDefault().Select(Function(a) a.Id))
        ' The providers table includes the PRO grouping under its Id column.
        Assert.Contains(iOtro, oDal.GetAgrupacionesProveedores().Rows.Cast(Of DataRow).Select(Function(r) CInt(r("Id"))))
    End Sub

    <Fact>
    Public Sub Delete_RemovesTheGroupingAndCountsIt()
        Dim oDal As New CLS_AgrupacionesDAL
        Dim iId As Integer = oDal.Insert(New CLS_AgrupacionesInfo With {.Nombre = "Quitar", .Origen = "PRO", .TipoComprobante = "I"})
        ' Delete returns the count of rows removed, which is 0 once the Id is gone.
        Assert.Equal(1, oDal.Delete(iId))
        Assert.Null(oDal.GetEntityObjects(iId))
        Assert.Equal(0, oDal.Delete(iId))
    End Sub

    <Fact>
    Public Sub DeleteInTransaction_RemovesTheGroupingOnlyForTheUserWhoMadeIt()
        Dim oDal As New CLS_AgrupacionesDAL
        oDal.GetEntityObjects()
        Dim iId As Integer = oDal.Insert(New CLS_AgrupacionesInfo With {.Nombre = "Borrable", .Origen = "PRO", .TipoComprobante = "I"})
        ' The creator is set to AB directly in SQL, since deletion depends on it.
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("UPDATE gAgrupaciones SET _createdby = 'AB' WHERE Id = " & iId, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        For Each sUsuario As String In {"CD", "AB"}
            ' The current user is global state, so every later call in this process sees this
            ' value.
            LORVAVEX.PROCNASA.GLOBAL.gUsuario = New LORVAVEX.PROCNASA.BusinessLayer.CLS_USUARIO With {.Iniciales = sUsuario}
            ' Each user gets a new transaction object, committed before the check.
            Dim oTrx As New LORVAVEX.PROCNASA.DataAccess.CLS_SqlCommandWithTransaction(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            ' Delete reports True for both users, even when nothing is removed.
            Assert.True(oDal.Delete(iId, oTrx))
            oTrx.CommitTransaction()
            ' The row survives CD's delete and is gone after AB's delete.
            Assert.Equal(sUsuario = "CD", oDal.GetEntityObjects(iId) IsNot Nothing)
        Next
    End Sub
End Class

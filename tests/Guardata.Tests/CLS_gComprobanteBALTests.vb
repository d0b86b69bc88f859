Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>An invoice saved inside the import's transaction: kept on commit, gone on rollback.</summary>
Public Class CLS_gComprobanteBALTests
    Implements IClassFixture(Of SqlServerFixture)

    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub Save_InTransaction_RollBackDropsIt_CommitKeepsIt()
        Dim oBal As New CLS_gComprobanteBAL
        ' The transaction is opened on the system connection string, which the later reads outside
        ' it also see.
        Using oTran As New CLS_SqlCommandWithTransaction(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            ' Save returns a positive id while the transaction is still open.
            Assert.True(oBal.Save(New CLS_gComprobanteInfo With {.IdgMaestra = 51, .UUID = "44444444-DDDD-4000-8000-000000000051", .Total = 10}, oTran) > 0)
            oTran.RollBackTransaction()
        End Using
        ' After the rollback, no invoice is found for IdgMaestra 51.
        Assert.Null(New CLS_gComprobanteDAL().GetEntityObject(51))

        Dim iId As Integer
        Using oTran As New CLS_SqlCommandWithTransaction(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            iId = oBal.Save(New CLS_gComprobanteInfo With {.IdgMaestra = 52, .UUID = "44444444-DDDD-4000-8000-000000000052", .Total = 10}, oTran)
            oTran.CommitTransaction()
            ' A rollback issued after the commit leaves the committed invoice in place, as the
            ' read below confirms.
            oTran.RollBackTransaction()
        End Using
        ' The invoice is found by its IdgMaestra, 52, and carries the id Save returned inside the
        ' transaction.
        Assert.Equal(iId, New CLS_gComprobanteDAL().GetEntityObject(52).Id)
    End Sub
End Class

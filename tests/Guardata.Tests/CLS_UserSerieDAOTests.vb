Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>The series assigned to each user (book Aud_UserSerie) through its data-layer class.</summary>
Public Class CLS_UserSerieDAOTests
    Implements IClassFixture(Of SqlServerFixture)

    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub Insert_ReadsBackByUser_UpdateChangesIt_DeleteByUserRemovesOnlyTheirs()
        Dim oDao As New CLS_UserSerieDAO
        Dim iId As Integer = oDao.Insert(New CLS_UserSerieInfo With {.Usuario = "ana", .Serie = "A"})
        oDao.Insert(New CLS_UserSerieInfo With {.Usuario = "luis", .Serie = "B"})
        ' GetUserSerie returns a list; Single confirms that "ana" has one row, separate from
        ' "luis".
        Dim oRead As CLS_UserSerieInfo = oDao.GetUserSerie("ana").Single
        Assert.Equal({CStr(iId), "ana", "A"}, {CStr(oRead.Id), oRead.Usuario, oRead.Serie})

        oRead.Serie = "FA"
        ' Update reports one affected row for the edited series.
        Assert.Equal(1, oDao.Update(oRead))
        Assert.Equal("FA", oDao.GetUserSerie("ana").Single.Serie)

        ' DeleteByUser returns the number of rows removed, one here. The later reads show that
        ' "luis" keeps series "B".
        Assert.Equal(1, oDao.DeleteByUser("ana"))
        Assert.Empty(oDao.GetUserSerie("ana"))
        Assert.Equal("B", oDao.GetUserSerie("luis").Single.Serie)
    End Sub
End Class

Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>Receipt-to-group links of the gGruposComprobantes book through CLS_GruposComprobantesDAL.</summary>
Public Class CLS_GruposComprobantesDALTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' The fixture is taken only so xUnit prepares the database before these tests run; the
    ''' constructor keeps nothing, and each test makes its own DAL.
    ''' </summary>
    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub Insert_ReadsBackByGroupAndMonth_UpdateChangesIt_DeleteUnlinks()
        ' The steps run in this order: insert two links, read them back by group, by month and
        ' year, and by membership, update one, then remove each through a different Delete
        ' overload.
        Dim oDal As New CLS_GruposComprobantesDAL
        Dim oLiga As New CLS_GruposComprobantesInfo With {.gMaestraId = 11, .UUID = "U-1", .GruposNombreId = 5, .Mes = "Marzo", .Año = 2023, .RFC = "AAA010101AAA", .Monto = 10.5}
        oLiga.Id = oDal.Insert(oLiga)
        ' This link is in year 2024 and group 6, so it must not appear in the 2023 or group 5
        ' queries that follow.
        oDal.Insert(New CLS_GruposComprobantesInfo With {.gMaestraId = 12, .UUID = "U-2", .GruposNombreId = 6, .Mes = "Marzo", .Año = 2024})

        Dim oRead As CLS_GruposComprobantesInfo = oDal.GetEntityObjectByGroupId(5).Single
        Assert.Equal({oLiga.Id, 11, 5, 2023}, {oRead.Id, oRead.gMaestraId, oRead.GruposNombreId, oRead.Año})
        Assert.Equal({"U-1", "Marzo"}, {oRead.UUID, oRead.Mes})
        Assert.Equal({oLiga.Id}, oDal.GetEntityObjectsByMonthYear(2023, "Marzo").Select(Function(g) g.Id))
        ' A month with no links gives Nothing rather than an empty list; the group query behaves
        ' the same way once its links are gone.
        Assert.Null(oDal.GetEntityObjectsByMonthYear(2023, "Abril"))
        Assert.True(oDal.ExistInGroup("U-1", 5))
        Assert.False(oDal.ExistInGroup("U-1", 6))

        oLiga.Mes = "Abril"
        Assert.Equal(1, oDal.Update(oLiga))
        Assert.Equal("Abril", oDal.GetEntityObjectByGroupId(5).Single.Mes)

        ' Delete with a gMaestraId and a group removes the one link 11 to 5 and leaves the group 6
        ' link in place.
        Assert.Equal(1, oDal.Delete(11, 5))
        Assert.Null(oDal.GetEntityObjectByGroupId(5))
        Assert.NotNull(oDal.GetEntityObjectByGroupId(6))
        ' The overload that takes a number and the DAL's own connection string, given 6, removes
        ' the group 6 link.
        Assert.Equal(1, oDal.Delete(6, oDal.ConnectionString))
        Assert.Null(oDal.GetEntityObjectByGroupId(6))
    End Sub
    <Fact>
    Public Sub GetDistinctGroup_ListsEachGroupOnce_DeleteByIdRemovesThatLink()
        Dim oDal As New CLS_GruposComprobantesDAL
        ' Receipt 21 is linked to groups 7, 8 and 9, and group 7 also gets receipt 22, so the
        ' distinct list has repeats to drop.
        Dim iId As Integer = oDal.Insert(New CLS_GruposComprobantesInfo With {.gMaestraId = 21, .UUID = "U-21", .GruposNombreId = 7})
        oDal.Insert(New CLS_GruposComprobantesInfo With {.gMaestraId = 21, .UUID = "U-21", .GruposNombreId = 8})
        oDal.Insert(New CLS_GruposComprobantesInfo With {.gMaestraId = 21, .UUID = "U-21", .GruposNombreId = 9})
        oDal.Insert(New CLS_GruposComprobantesInfo With {.gMaestraId = 22, .UUID = "U-22", .GruposNombreId = 7})

        Dim lGrupos As List(Of Integer) = oDal.GetDistinctGroup
        Assert.Equal(lGrupos.Distinct.Count, lGrupos.Count)
        ' The list may hold groups from other rows of the shared table, so the test only requires
        ' 7, 8 and 9 to be among them.
        Assert.Subset(lGrupos.ToHashSet, New HashSet(Of Integer) From {7, 8, 9})

        ' Delete with a single integer removes the link with that Id, so group 7 keeps only the
        ' U-22 link and group 8 keeps its own.
        oDal.Delete(iId)
        Assert.Equal({"U-22"}, oDal.GetEntityObjectByGroupId(7).Select(Function(g) g.UUID))
        Assert.Single(oDal.GetEntityObjectByGroupId(8))
    End Sub
End Class

Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>Invoice series (eduBOOK_COS_SERIES with its folio ranges in the detail table) through CLS_SerieDAO.</summary>
Public Class CLS_SerieDAOTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' Fixture whose database holds the series tables.
    ''' </summary>
    Private ReadOnly Db As SqlServerFixture

    Public Sub New(ByVal Db As SqlServerFixture)
        Me.Db = Db
    End Sub

    <Fact>
    Public Sub Insert_ReadsBackWithTheRangeOfTheNextFolio_NextFolioMoves_UpdateReplacesTheRanges()
        Dim oDao As New CLS_SerieDAO
        ' The spaces around " A " are trimmed: it reads back as "A" and is found by "A".
        Dim oSerie As New CLS_SerieInfo With {.Serie = " A ", .FirstFolio = 1, .Rfc = "AAA010101AAA", .OperationType = TypeCFD.Egreso, .BookId = 3,
                                              .IsRetencion = True, .TimbraFactura = "S", .OmitirFactura = False}
        ' Two folio ranges, 1–100 and 101–200, each with its own approval data.
        oSerie.Folios.Add(New CLS_FoliosInfo With {.ApprovalNumber = 100, .ApprovalYear = 2020, .FirstFolio = 1, .LastFolio = 100, .SerialKey = "K1", .XmlFolios = "<f/>"})
        oSerie.Folios.Add(New CLS_FoliosInfo With {.ApprovalNumber = 200, .ApprovalYear = 2021, .FirstFolio = 101, .LastFolio = 200, .SerialKey = "K2"})
        Dim iId As Integer = oDao.Insert(oSerie)

        ' NextFolio starts at FirstFolio 1, so the approval data, key and XML come from the first
        ' range. LastFolio reads 200, the end of the second range.
        Dim oRead As CLS_SerieInfo = oDao.GetSerie(iId)
        Assert.Equal({"A", "AAA010101AAA", "S", "K1", "<f/>"}, {oRead.Serie, oRead.Rfc, oRead.TimbraFactura, oRead.SerialKey, oRead.XmlFolios})
        Assert.Equal({CLng(iId), 1L, 3L, 100L, 2020L, 200L}, {CLng(oRead.Id), oRead.NextFolio, CLng(oRead.BookId), CLng(oRead.ApprovalNumber), CLng(oRead.ApprovalYear), oRead.LastFolio})
        Assert.Equal(TypeCFD.Egreso, oRead.OperationType)
        ' Active reads True though it was never set.
        Assert.Equal({True, True, False}, {oRead.Active, oRead.IsRetencion, oRead.OmitirFactura})
        Assert.Equal(2, oRead.Folios.Count)
        Assert.Equal(iId, oDao.GetSerieBySerie("A").Id)
        Assert.Null(oDao.GetSerieBySerie("Z"))

        ' SetNextFolio advances the next folio by one, from 1 to 2.
        oDao.SetNextFolio(oRead)
        Assert.Equal(2L, oDao.GetSerie(iId).NextFolio)
        ' Folio 150 lies in the range 101–200, so the approval number read back switches to 200.
        oDao.SetNextFolioTo(oRead, 150)
        Assert.Equal({150L, 200L}, {oDao.GetSerie(iId).NextFolio, CLng(oDao.GetSerie(iId).ApprovalNumber)})

        oRead.NextFolio = 7
        ' The new list holds one range, 1–50, in place of both earlier ranges.
        oRead.Folios = New List(Of CLS_FoliosInfo) From {New CLS_FoliosInfo With {.ApprovalNumber = 300, .ApprovalYear = 2022, .FirstFolio = 1, .LastFolio = 50}}
        ' Update returns one row affected and writes NextFolio 7 with the new range's approval 300
        ' and last folio 50.
        Assert.Equal(1, oDao.Update(oRead))
        Dim oUpdated As CLS_SerieInfo = oDao.GetSerie(iId)
        Assert.Equal({7L, 300L, 50L}, {oUpdated.NextFolio, CLng(oUpdated.ApprovalNumber), oUpdated.LastFolio})
        Assert.Equal(1, oUpdated.Folios.Count)
    End Sub

    <Fact>
    Public Sub GetFoliosSATbyRFC_EmptyWithoutTheSatFolioTable_TheIssuersSeriesInOrderOnceItExists()
        Dim oDao As New CLS_SerieDAO
        ' Before ADM_TRX_FACT_FOLIOS exists, the lookup gives an empty table instead of failing.
        Assert.False(oDao.SatFoliosTableExists())
        Assert.Equal(0, oDao.GetFoliosSATbyRFC("AAA010101AAA").Rows.Count)

        Db.Execute("CREATE TABLE ADM_TRX_FACT_FOLIOS (RFC_EMISOR VARCHAR(13), SERIE VARCHAR(10))")
        ' Issuer AAA gets series B then A, and another issuer gets C.
        Db.Execute("INSERT INTO ADM_TRX_FACT_FOLIOS VALUES ('AAA010101AAA', 'B'), ('BBB010101BBB', 'C'), ('AAA010101AAA', 'A')")
        Assert.True(oDao.SatFoliosTableExists())
        ' Only AAA's series come back, ordered A then B whatever the insert order.
        Assert.Equal({"A", "B"}, oDao.GetFoliosSATbyRFC("AAA010101AAA").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("SERIE"))))
    End Sub
End Class

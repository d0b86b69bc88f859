Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>Addendas of the eFact_Addendas book through CLS_AddendaDAO.</summary>
Public Class CLS_AddendaDAOTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' The fixture is requested so xUnit prepares the database; this class keeps no reference to
    ''' it.
    ''' </summary>
    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub Insert_GetAddendaPicksTheRfcsRowForTheType_UpdateChangesIt()
        Dim oDao As New CLS_AddendaDAO
        ' Every property gets a non-default value so that the read-back can check each column.
        ' AdddendaViewId is the property's own spelling.
        Dim oFactura As New CLS_AddendaInfo With {.Rfc = "AAA010101AAA", .NombreComercial = "Tienda", .TipoComprobante = "1", .AddendaXmlFile = "<factura/>",
                                                  .AddendaType = 2, .AddendaBookId = 5, .AdddendaViewId = 3, .AddendaComplemento = "1"}
        oFactura.Id = oDao.Insert(oFactura)
        ' This is a second row with the same RFC and another TipoComprobante, so GetAddenda has to
        ' filter on both values.
        Dim iNota As Integer = oDao.Insert(New CLS_AddendaInfo With {.Rfc = "AAA010101AAA", .TipoComprobante = "2", .AddendaXmlFile = "<nota/>"})

        Dim oRead As CLS_AddendaInfo = oDao.GetAddenda(New CLS_AddendaInfo With {.Rfc = "AAA010101AAA", .TipoComprobante = "1"})
        ' The integer columns are compared as one array, element by element.
        Assert.Equal({oFactura.Id, 5, 3, 2}, {oRead.Id, oRead.AddendaBookId, oRead.AdddendaViewId, oRead.AddendaType})
        Assert.Equal({"Tienda", "1", "<factura/>", "1"}, {oRead.NombreComercial, oRead.TipoComprobante, oRead.AddendaXmlFile, oRead.AddendaComplemento})
        ' IsAddendaGeneral was never set, so it reads back False.
        Assert.False(oRead.IsAddendaGeneral)
        Assert.Equal(iNota, oDao.GetAddenda(New CLS_AddendaInfo With {.Rfc = "AAA010101AAA", .TipoComprobante = "2"}).Id)
        ' An RFC with no rows gives Nothing, not an empty object.
        Assert.Null(oDao.GetAddenda(New CLS_AddendaInfo With {.Rfc = "ZZZ010101ZZZ", .TipoComprobante = "1"}))

        oFactura.AddendaXmlFile = "<otra/>"
        oFactura.IsAddendaGeneral = True
        ' Update returns the affected row count, which is 1 for one Id.
        Assert.Equal(1, oDao.Update(oFactura))
        oRead = oDao.GetAddenda(New CLS_AddendaInfo With {.Rfc = "AAA010101AAA", .TipoComprobante = "1"})
        Assert.Equal("<otra/>", oRead.AddendaXmlFile)
        Assert.True(oRead.IsAddendaGeneral)
        ' After the update only oFactura carries the general flag. The assertion expects exactly
        ' its Id, so it holds only while no other general addenda exist in the fixture database.
        Assert.Equal({oFactura.Id}, oDao.GetAddendaTemplates().Select(Function(a) a.Id))
    End Sub

    <Fact>
    Public Sub FindBy_FiltersOnTheFieldsThatDifferFromANewAddenda()
        Dim oDao As New CLS_AddendaDAO
        ' The apostrophe in the trade name has to survive whatever filter FindBy builds.
        Dim iId As Integer = oDao.Insert(New CLS_AddendaInfo With {.Rfc = "BBB010101BBB", .NombreComercial = "O'Neil", .TipoComprobante = "3", .AddendaType = 7})
        oDao.Insert(New CLS_AddendaInfo With {.Rfc = "BBB010101BBB", .TipoComprobante = "3", .AddendaType = 8})

        ' Properties left at a new instance's defaults are not filtered on. Rfc plus AddendaType 7
        ' therefore matches only the first row, not the type 8 one.
        Assert.Equal({iId}, oDao.FindBy(New CLS_AddendaInfo With {.Rfc = "BBB010101BBB", .AddendaType = 7}).Select(Function(a) a.Id))
        Assert.Equal({iId}, oDao.FindBy(New CLS_AddendaInfo With {.NombreComercial = "O'Neil"}).Select(Function(a) a.Id))
        ' Both rows share RFC BBB010101BBB and type 3, so filtering on those two gives 2.
        Assert.Equal(2, oDao.FindBy(New CLS_AddendaInfo With {.Rfc = "BBB010101BBB", .TipoComprobante = "3"}).Count)
        ' No match gives Nothing rather than an empty list.
        Assert.Null(oDao.FindBy(New CLS_AddendaInfo With {.Rfc = "BBB010101BBB", .AddendaType = 9}))
    End Sub

    <Fact>
    Public Sub AlterTableFieldAddenda_KeepsTheAddendaXml()
        Dim oDao As New CLS_AddendaDAO
        ' The text is 5,021 characters in total, so a narrower column after the alteration would
        ' cut it.
        Dim sXml As String = "<addenda>" & New String("x"c, 5000) & "</addenda>"
        oDao.Insert(New CLS_AddendaInfo With {.Rfc = "BBB010101BBB", .TipoComprobante = "1", .AddendaXmlFile = sXml})
        ' The column is altered while a row already holds data, and that row must come back whole.
        oDao.AlterTableFieldAddenda()
        Assert.Equal(sXml, oDao.GetAddenda(New CLS_AddendaInfo With {.Rfc = "BBB010101BBB", .TipoComprobante = "1"}).AddendaXmlFile)
    End Sub
End Class

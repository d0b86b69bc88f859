Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.BackgroundTask

''' <summary>CLS_gMaestraBAL's look-ups of the master ledger (XML, acuse, by month, paged, by day) and the report catalog's Save.</summary>
Public Class CLS_gMaestraBALTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' Set once by the constructor and used by every part of this partial class for direct SQL
    ''' checks.
    ''' </summary>
    Private ReadOnly oDb As SqlServerFixture

    Public Sub New(ByVal Db As SqlServerFixture)
        oDb = Db
    End Sub

    ''' <summary>
    ''' Inserts a July 2031 row stamped at 9:00 on the given day, with XML, acuse and total set. It
    ''' returns the new id.
    ''' </summary>
    Private Shared Function Alta(ByVal oBal As CLS_gMaestraBAL, ByVal UUID As String, ByVal Origen As String, ByVal Cancelado As Boolean, ByVal Dia As Integer) As Integer
        Dim oInfo As New CLS_gMaestraInfo With {.uuid = UUID, .Origen = Origen, .RFCEmisor = "EMI010101AAA", .RFCReceptor = "REC010101AAA", .Mes = "Julio", .Año = 2031,
            .FechaTimbrado = New Date(2031, 7, Dia, 9, 0, 0), .XML = "<cfdi " & UUID & "/>", .AcuseCancelado = "acuse " & UUID, .Cancelado = Cancelado, .Total = 10}
        Return oBal.gMaestraDAL.Insert(oInfo, oBal.gMaestraDAL.FieldName)
    End Function

    <Fact>
    Public Sub LookUps_ReadTheRowsOfTheirMonthOriginDayAndPage()
        Dim oBal As New CLS_gMaestraBAL
        Dim iId1 As Integer = Alta(oBal, "B1B1B1B1-0000-4000-8000-000000000001", "Clientes", False, 3)
        Dim iId2 As Integer = Alta(oBal, "B1B1B1B1-0000-4000-8000-000000000002", "Proveedores", True, 3)
        Dim iId3 As Integer = Alta(oBal, "B1B1B1B1-0000-4000-8000-000000000003", "Clientes", False, 4)

        ' GetXML has overloads by numeric id and by UUID string; both read the stored XML.
        Assert.Equal("<cfdi B1B1B1B1-0000-4000-8000-000000000001/>", oBal.GetXML(iId1))
        Assert.Equal("<cfdi B1B1B1B1-0000-4000-8000-000000000002/>", oBal.GetXML("B1B1B1B1-0000-4000-8000-000000000002"))
        ' The id is passed as a string here.
        Assert.Equal("B1B1B1B1-0000-4000-8000-000000000003", oBal.GetUUIDLByID(CStr(iId3)))
        Assert.Equal("acuse B1B1B1B1-0000-4000-8000-000000000002", oBal.GetAcuseCancelado(iId2))
        ' An unknown UUID gives an empty acuse, not Nothing.
        Assert.Equal("", oBal.GetAcuseCancelado("FFFFFFFF-0000-4000-8000-000000000009"))

        ' With False the XML is not loaded, so it reads back as "". The quoted origin keeps just
        ' the two client rows.
        Dim lMes As List(Of CLS_gMaestraInfo) = oBal.GetEntityObjectsbyMesAño("Julio", 2031, False, "'Clientes'")
        Assert.Equal({iId1, iId3}, lMes.Select(Function(i) i.ID).ToArray)
        Assert.Equal("", lMes(0).XML)
        ' With True and the field-name map, the unquoted origin list with a space still matches
        ' all three rows, and the XML is loaded.
        lMes = oBal.GetEntityObjectsbyMesAño("Julio", 2031, True, oBal.gMaestraDAL.FieldName, "Clientes, Proveedores")
        Assert.Equal(3, lMes.Count)
        Assert.Equal("<cfdi B1B1B1B1-0000-4000-8000-000000000003/>", lMes(2).XML)

        Dim oAviso As New CLS_BackgroundCallBack
        Dim iAvisados As Integer = -1
        ' The handler captures the value sent with Fired, so the test can check what the paged
        ' read reports through the callback.
        AddHandler oAviso.Fired, Sub(r) iAvisados = r.IntValue
        Dim lPagina As List(Of CLS_gMaestraInfo) = oBal.GetEntityObjectsbyMesAñoNewSP("Julio", 2031, False, "ana", Nothing, Nothing, False, 2, 1, "Clientes,Proveedores", New List(Of Integer), False, oAviso, "", "", "")
        Assert.Equal({iId3}, lPagina.Select(Function(i) i.ID).ToArray)
        Assert.Equal(1, iAvisados)
        ' With an empty month, year 0 and a day range from day 3 to day 3, both day-3 rows come
        ' back, the cancelled one included. The day-4 row stays out.
        lPagina = oBal.GetEntityObjectsbyMesAñoNewSP("", 0, False, "ana", New Date(2031, 7, 3), New Date(2031, 7, 3), True, 1, 10, "Clientes,Proveedores", Nothing, True, Nothing, "REC010101AAA", "", "")
        Assert.Equal({iId1, iId2}, lPagina.Select(Function(i) i.ID).ToArray)

        ' The RFC list is comma-separated; the row is found because one entry matches its emitter.
        Dim dtDia As DataTable = oBal.GetComprobantesSAT(New Date(2031, 7, 4), "Clientes", "XXX010101XXX,EMI010101AAA")
        Assert.Equal({CLng(iId3)}, dtDia.Rows.Cast(Of DataRow).Select(Function(r) CLng(r("ID"))).ToArray)
        ' The same day and origin with a list lacking the emitter's RFC give no rows.
        Assert.Equal(0, oBal.GetComprobantesSAT(New Date(2031, 7, 4), "Clientes", "XXX010101XXX").Rows.Count)
    End Sub

    <Fact>
    Public Sub ByFechas_ReadsTheRowsOfTheStampDays_CancelledListStopsAtItsFilters()
        Dim oBal As New CLS_gMaestraBAL
        Dim oCampos As CLS_gMaestraInfo.FieldNames = oBal.gMaestraDAL.FieldName
        ' Three rows stamped at 23:00 on days 1, 2 and 3.
        Dim iIds As Integer() = {1, 2, 3}.Select(Function(i) oBal.gMaestraDAL.Insert(New CLS_gMaestraInfo With {.uuid = "F3F3F3F3-0000-4000-8000-00000000000" & i, .Origen = "Clientes",
            .Mes = "Marzo", .Año = 2033, .FechaTimbrado = New Date(2033, 3, i, 23, 0, 0)}, oCampos)).ToArray

        ' The range from day 1 to day 2 includes the day-2 row stamped at 23:00, so the end date
        ' covers its whole day, while day 3 stays out.
        Assert.Equal({iIds(0), iIds(1)}, oBal.GetEntityObjectsByFechas(New Date(2033, 3, 1), New Date(2033, 3, 2), oCampos).Select(Function(i) i.ID).ToArray)
        Assert.Equal({iIds(0), iIds(1)}, oBal.GetEntityObjectsByFechas2(New Date(2033, 3, 1), New Date(2033, 3, 2), oCampos).Select(Function(i) i.ID).ToArray)
        LORVAVEX.PROCNASA.GLOBAL.gUsuario = New LORVAVEX.PROCNASA.BusinessLayer.CLS_USUARIO With {.Iniciales = "A"}
        ' the cancelled list's filters name the origin column as a table (Origen.Sucursal, Origen.Folio): it stops there
        Assert.Contains("Origen.Sucursal", Assert.Throws(Of Exception)(Function() oBal.GetCancelledEntityObjectsbyMesAño("4", 2033, False, oCampos, "'Clientes'")).Message)
    End Sub

    <Fact>
    Public Sub ByFechas2_ReadsOnlyTheGivenOrigins()
        Dim oBal As New CLS_gMaestraBAL
        Dim oCampos As CLS_gMaestraInfo.FieldNames = oBal.gMaestraDAL.FieldName
        ' The index from Select gives the UUID suffixes 0 and 1, and the origin is taken from the
        ' array.
        Dim iIds As Integer() = {"Clientes", "Proveedores"}.Select(Function(o, i) oBal.gMaestraDAL.Insert(New CLS_gMaestraInfo With {.uuid = "F4F4F4F4-0000-4000-8000-00000000000" & i, .Origen = o,
            .Mes = "Abril", .Año = 2034, .FechaTimbrado = New Date(2034, 4, 1, 9, 0, 0)}, oCampos)).ToArray
        ' The optional origin argument restricts the result to the supplier row.
        Assert.Equal({iIds(1)}, oBal.GetEntityObjectsByFechas2(New Date(2034, 4, 1), New Date(2034, 4, 2), oCampos, "Proveedores").Select(Function(i) i.ID).ToArray)
    End Sub

    <Fact>
    Public Sub ImportarFenreVik_WithoutItsStagingTableSaysSo_WithItEmptiesItBeforeReadingOracle()
        Dim oBal As New CLS_gMaestraBAL
        ' Every import argument is fixed except the staging table's name.
        Dim Importar = Function(Tabla As String) oBal.ImportarFenreVikGuardata(20330101, 20330131, "localhost", "tcp", "1521", "XE", "FENREVIK", "u", "p", "Proveedores", "PCK", "F_PROV", "", 0, "", 0, "", Tabla, "EMI010101AAA")
        ' A missing staging table is reported through the returned message rather than thrown.
        Assert.Equal("No se encontró la tabla de trabajo indicada", Importar("StagingFenreVik"))

        oDb.Execute("CREATE TABLE StagingFenreVik (Id INT IDENTITY(1,1) PRIMARY KEY, UUID NVARCHAR(60) NULL)")
        oDb.Execute("INSERT INTO StagingFenreVik (UUID) VALUES ('viejo')")
        Assert.Contains("ORA-12541", Importar("StagingFenreVik")) ' no Oracle server here
        ' The old staging row is gone after the failed connection, so the table was emptied before
        ' the source was read.
        Assert.Equal(0, CInt(oDb.Execute("SELECT COUNT(*) FROM StagingFenreVik")))
    End Sub

    <Fact>
    Public Sub IsExist_FindsNoStoredProcedureTheDatabaseLacks()
        Assert.False(New CLS_gMaestraBAL().IsExist("GetEntradasSalidas"))
    End Sub

    <Fact>
    Public Sub ReportSave_InsertsThenUpdatesTheReportAndReplacesItsQuestions()
        Dim oReportBAL As New CLS_ReportBAL
        Dim oReport As New CLS_ReportInfo With {.Name = "B1_Reporte", .Description = "Prueba", .ReportType = CLS_ReportInfo.eReportType.CrossTab, .SQLStatement = "SELECT 1"}
        Dim lQuestions As New List(Of CLS_ReportQuestionInfo) From {
            New CLS_ReportQuestionInfo With {.FilterName = "Anio", .FieldType = CLS_ReportQuestionInfo.eFieldType.NumberInteger, .CompareOperator = CLS_ReportQuestionInfo.eCompareOperator.Igual_A, .Obligatorio = True, .HelpId = 7},
            New CLS_ReportQuestionInfo With {.FilterName = "Fecha", .FieldType = "Varchar", .CompareOperator = "-", .DefaultValue = "2031-07-01"}}
        ' Save inserts the report with its questions and writes the new id back onto the report
        ' object.
        Dim iId As Integer = oReportBAL.Save(oReport, lQuestions)
        Assert.True(iId > 0)
        Assert.Equal(iId, oReport.Id)

        Dim oRead As CLS_ReportInfo = oReportBAL.GetReport("B1_Reporte")
        Assert.Equal({"Prueba", "SELECT 1"}, {oRead.Description, oRead.SQLStatement})
        Assert.Equal(CLS_ReportInfo.eReportType.CrossTab, oRead.ReportType)
        ' ActualizarPorChk reads back True although the test never set it.
        Assert.True(oRead.ActualizarPorChk)
        Dim sWhere As String = " FROM eBook_ReportQuestions WHERE ReportId = " & iId & " AND FilterName = "
        ' The enum-valued question is stored as the names "NumberInteger" and "Igual_A", together
        ' with its help id 7.
        Assert.Equal({"NumberInteger", "Igual_A", "7"}, {CStr(oDb.Execute("SELECT FieldType" & sWhere & "'Anio'")), CStr(oDb.Execute("SELECT CompareOperator" & sWhere & "'Anio'")), CStr(oDb.Execute("SELECT HelpId" & sWhere & "'Anio'"))})
        ' The string-valued question keeps "Varchar", "-" and its default value as given.
        Assert.Equal({"Varchar", "-", "2031-07-01"}, {CStr(oDb.Execute("SELECT FieldType" & sWhere & "'Fecha'")), CStr(oDb.Execute("SELECT CompareOperator" & sWhere & "'Fecha'")), CStr(oDb.Execute("SELECT DefaultValue" & sWhere & "'Fecha'"))})

        oRead.ActualizarPorChk = False
        oRead.SQLStatement = "SELECT 2"
        ' Saving the loaded report returns the same id, so the existing row is updated rather than
        ' a second report inserted.
        Assert.Equal(iId, oReportBAL.Save(oRead, lQuestions.Take(1).ToList))
        oRead = oReportBAL.GetReport("B1_Reporte")
        Assert.Equal("SELECT 2", oRead.SQLStatement)
        Assert.False(oRead.ActualizarPorChk)
        ' The question list passed on this save replaces the stored one, leaving one question.
        Assert.Equal(1, CInt(oDb.Execute("SELECT COUNT(*) FROM eBook_ReportQuestions WHERE ReportId = " & iId)))
    End Sub

    ' The invoices-and-payments report of the clients, with its questions: year, month and the title and subtitle with their defaults.
    <Fact>
    Public Sub GetOrCreateGenericFacturasPagosProveedoresClientes_SavesTheReportWithItsTitles()
        ' The key "FacturasPagosClientes" produces the report saved under the name checked on the
        ' next line.
        Dim iId As Integer = New CLS_gMaestraBAL().GetOrCreateGenericFacturasPagosProveedoresClientes(0, "FacturasPagosClientes", New CLS_gMaestraInfo.FieldNames, New CLS_Pago.FieldNames, New CLS_DoctoRelacionado.FieldNames)
        Assert.Equal(iId, New CLS_ReportBAL().GetReport("REPORTE.FACTURAS.PAGOS.CLIENTES").Id)
        ' Questions come back in Id order: year and month without defaults, then the title and the
        ' second title line with their stored defaults.
        Assert.Equal({"Anio|", "Mes|", "TitleReport|Reporte de facturas y pagos", "TitleReportL2|$$FiltroRFC$$ "},
                     LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("SELECT FilterName, DefaultValue FROM eBook_ReportQuestions WHERE ReportId = " & iId & " ORDER BY Id", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString).
                        Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString & "|" & r(1).ToString))
    End Sub

    <Fact>
    Public Sub FacturasDuplicadasOfCfdve_LeaveTheProductSalesReportAsItIs()
        Dim oBal As New CLS_gMaestraBAL
        Dim iVentas As Integer = oBal.GetOrCreateGetReporteGetVentasProducto_100(0, oBal.gMaestraDAL.FieldName)
        ' Creating the duplicates report returns a different, positive id.
        Dim iDuplicadas As Integer = oBal.GetOrCreateGetReporteGetFacturasDuplicadas(1, oBal.gMaestraDAL.FieldName)
        Assert.True(iDuplicadas > 0 AndAlso iDuplicadas <> iVentas)
        ' The product sales report keeps the id it had before the duplicates report was created.
        Assert.Equal(iVentas, New CLS_ReportBAL().GetReport("REPORTE.VENTAS.PRODUCTO.100").Id)
    End Sub

    <Fact>
    Public Sub GetMaestraOutputFileName_FillsTheFormatFromTheRowAndItsTemplate_VersionIsReadAndWritten()
        Dim oBal As New CLS_gMaestraBAL
        ' A template row whose first major account is 4100; its id links it to the gMaestra row
        ' below.
        Dim iPlantilla As Integer = CInt(oDb.Execute("INSERT INTO tGEN_PLANTILLAS (PrimerCuentaMayor) VALUES (N'4100'); SELECT CAST(SCOPE_IDENTITY() AS INT)"))
        Dim iId As Integer = CInt(oDb.Execute("INSERT INTO gMaestra (uuid, Serie, Folio, PlantillaId) VALUES (N'C3C3', N'A', N'105', @P); SELECT CAST(SCOPE_IDENTITY() AS INT)", New SqlClient.SqlParameter("@P", iPlantilla)))
        ' The placeholders are filled from the row's series and folio and from its template's
        ' account: "A", "105" and "4100" give "A-105-4100".
        Assert.Equal("A-105-4100", oBal.GetMaestraOutputFileName(New CLS_gMaestraInfo With {.ID = iId, .uuid = "C3C3"}, "<<SERIE>>-<<FOLIO>>-<<PRIMERCUENTAMAYOR>>"))

        ' Before anything is written, the version reads as "".
        Assert.Equal("", oBal.getVersionAud_Sucursal())
        oBal.UpdateVersionAud_Suc("3.10.2")
        ' After the update, the version reads back as written.
        Assert.Equal("3.10.2", oBal.getVersionAud_Sucursal())
    End Sub
End Class

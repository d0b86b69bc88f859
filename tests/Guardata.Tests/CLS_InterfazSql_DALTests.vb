Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer

''' <summary>An outside table of CFDI to import, read, paged, marked and cleaned through CLS_InterfazSql_DAL.</summary>
Public Class CLS_InterfazSql_DALTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly oDb As SqlServerFixture

    Public Sub New(ByVal Db As SqlServerFixture)
        oDb = Db
    End Sub

    <Fact>
    Public Sub ImportTable_ReadMarkCountPageAndDeleteProcessed()
        ' Estatus is left NULL on insert, so no row starts out processed.
        oDb.Execute("CREATE TABLE ExtCFDI (UUID NVARCHAR(60) NULL, Total DECIMAL(18,2) NULL, Estatus NVARCHAR(10) NULL)")
        oDb.Execute("INSERT INTO ExtCFDI (UUID, Total) VALUES ('UUID-0001', 10); INSERT INTO ExtCFDI (UUID, Total) VALUES ('UUID-0002', 20); INSERT INTO ExtCFDI (UUID, Total) VALUES ('12345', 30)")
        Dim oDal As New CLS_InterfazSql_DAL
        ' The filter qualifies Total with MW_HById, the alias this test relies on the DAL's query
        ' giving the table; totals 20 and 30 pass the filter, and the result table is named after
        ' ExtCFDI.
        Dim dt As DataTable = oDal.GetComprobantes("ExtCFDI", "UUID, Total", "MW_HById.Total > 15")
        Assert.Equal("ExtCFDI", dt.TableName)
        ' The row order is not fixed, so the UUIDs are sorted before they are compared.
        Assert.Equal({"12345", "UUID-0002"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("UUID"))).OrderBy(Function(s) s))

        ' The call names the table, the UUID column, the UUID value, the status column and the
        ' status, and reports the one row it changed.
        Assert.Equal(1, oDal.UpdateExternalImportationStatus("ExtCFDI", "UUID", "UUID-0001", "Estatus", "OK"))
        ' For the row whose UUID is "12345", the same call reports no changed row.
        Assert.Equal(0, oDal.UpdateExternalImportationStatus("ExtCFDI", "UUID", "12345", "Estatus", "OK"))
        ' A UUID made only of a space is refused with this message.
        Assert.Contains("UUID/Folio unico del CFDI a actualizar es requerido", Assert.Throws(Of Exception)(Function() oDal.UpdateExternalImportationStatus("ExtCFDI", "UUID", " ", "Estatus", "OK")).Message)
        Assert.Equal(1, oDal.GetTotalCFDI("ExtCFDI", "Estatus = 'OK'"))
        ' An empty filter counts every row, so the count is three.
        Assert.Equal(3, oDal.GetTotalCFDI("ExtCFDI", ""))

        ' The range 1 to 2, ordered by the UUID column, gives these two rows, which the test sorts
        ' before comparing.
        Assert.Equal({"UUID-0001", "UUID-0002"}, oDal.GetCFDIByRange("ExtCFDI", 1, 2, "", "UUID").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("UUID"))).OrderBy(Function(s) s))

        ' Only the row marked OK goes; the two rows with a NULL Estatus stay, which leaves two.
        Assert.Equal(1, oDal.DeleteProcessed("ExtCFDI", "Estatus"))
        Assert.Equal(2, oDal.GetTotalCFDI("ExtCFDI", ""))
    End Sub

    <Fact>
    Public Sub GetTableColumns_NamesTheTableColumns_UnknownTableGivesNothing()
        oDb.Execute("CREATE TABLE ExtColumnas (UUID NVARCHAR(60) NULL, Total DECIMAL(18,2) NULL, Estatus NVARCHAR(10) NULL)")
        Dim oDal As New CLS_InterfazSql_DAL
        ' The column names come back in the table's own order.
        Assert.Equal({"UUID", "Total", "Estatus"}, oDal.GetTableColumns("ExtColumnas"))
        ' An unknown table gives Nothing.
        Assert.Null(oDal.GetTableColumns("NoExiste"))
    End Sub
    <Fact>
    Public Sub UpdateStatuImport_AsTheBusinessLayerHandsIt_StoresThePlainStatus_WhichDeleteProcessedFinds()
        oDb.Execute("CREATE TABLE ExtEstatus (UUID NVARCHAR(60) NULL, Estatus NVARCHAR(30) NULL)")
        ' All three statuses start as empty strings rather than NULL.
        oDb.Execute("INSERT INTO ExtEstatus (UUID, Estatus) VALUES ('U-1', ''); INSERT INTO ExtEstatus (UUID, Estatus) VALUES ('U-2', ''); INSERT INTO ExtEstatus (UUID, Estatus) VALUES ('U-3', '')")
        IO.Directory.CreateDirectory("C:") ' the update logs its SQL to C:\, under Mono a folder "C:" of the working directory
        Dim oBal As New LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_InterfazSql_BAL
        ' The UUIDs and the status are passed already quoted as SQL literals, the form the
        ' business layer hands them in.
        oBal.UpdateStatuImport("ExtEstatus", New List(Of String) From {"'U-1'", "'U-2'"}, "Estatus", "UUID", "'OK'")
        ' The status 'MAL' is not stored as given; the row reads back "ERROR VALIDA CFD".
        oBal.UpdateStatuImport("ExtEstatus", New List(Of String) From {"'U-3'"}, "Estatus", "UUID", "'MAL'")
        Assert.Equal("ERROR VALIDA CFD", oDb.Execute("SELECT Estatus FROM ExtEstatus WHERE UUID = 'U-3'"))
        ' DeleteProcessed reports two rows, the count of the rows marked OK, while the row holding
        ' the error status is not counted.
        Assert.Equal(2, New CLS_InterfazSql_DAL().DeleteProcessed("ExtEstatus", "Estatus"))
        ' Removes the "C:" folder that was made for the update's SQL log.
        IO.Directory.Delete("C:", True)
    End Sub

    <Fact>
    Public Sub OutsideTableChoice_ListsTheDatabasesTheTablesInOrderAndTheColumnsOfOne()
        ' ExtB is created before ExtA, so their order in the list shows sorting by name and not by
        ' creation.
        oDb.Execute("CREATE TABLE ExtB (Id INT NULL)")
        oDb.Execute("CREATE TABLE ExtA (UUID NVARCHAR(60) NULL, Total DECIMAL(18,2) NULL)")
        Dim oDal As New CLS_InterfazSql_DAL
        Assert.Contains("Lorvavex", oDal.GetDatabases().Rows.Cast(Of DataRow).Select(Function(r) CStr(r("name"))))
        Dim lTablas As List(Of String) = oDal.GetTablesName().Rows.Cast(Of DataRow).Select(Function(r) CStr(r("name"))).ToList
        ' ExtA sits directly before ExtB, as in a list sorted by name.
        Assert.True(lTablas.IndexOf("ExtA") >= 0 AndAlso lTablas.IndexOf("ExtA") + 1 = lTablas.IndexOf("ExtB"))
        ' The lower-case name still finds ExtA under the database's collation, and its columns
        ' come back in table order.
        Assert.Equal({"UUID", "Total"}, oDal.GetColumnsNameByExternalTable("exta").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("name"))))
        ' An unknown table gives an empty table here, unlike GetTableColumns, which gives Nothing.
        Assert.Equal(0, oDal.GetColumnsNameByExternalTable("NoExiste").Rows.Count)
    End Sub
End Class

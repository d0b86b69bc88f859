Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer.DIOT

''' <summary>The DIOT reports, the removal of DIOT invoice headers and the XML lookup through CLS_DIOT_DAL.</summary>
Public Class CLS_DIOT_DALTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly oDb As SqlServerFixture

    Public Sub New(ByVal Db As SqlServerFixture)
        oDb = Db
    End Sub

    <Fact>
    Public Sub Reports_RunTheStoredSQLWithYearMonthAndQuotedType_MissingReportFails()
        ' The stored SQL of the DIOT report reads the @YEAR and @MONTH values the DAL supplies.
        oDb.Execute("INSERT INTO eBook_Reports (Name, SQLStatement) VALUES (@N, @S)", New SqlParameter("@N", CLS_DIOT_DAL.ReportDIOT), New SqlParameter("@S", "SELECT @YEAR AS Anio, @MONTH AS Mes"))
        oDb.Execute("INSERT INTO eBook_Reports (Name, SQLStatement) VALUES (@N, @S)", New SqlParameter("@N", CLS_DIOT_DAL.ReportePedimentosPartidas), New SqlParameter("@S", "SELECT @MONTH AS Mes, @TYPE AS Tipo"))
        Dim oDal As New CLS_DIOT_DAL
        Dim oRow As DataRow = oDal.GetDIOT(2024, 3).Rows(0)
        Assert.Equal({2024L, 3L}, {CLng(oRow("Anio")), CLng(oRow("Mes"))})
        ' The type value contains an apostrophe.
        oRow = oDal.GetReportePartidasPedimentos(2024, 5, "O'Neil").Rows(0)
        ' The month comes back as 5 and the apostrophe in O'Neil survives intact, so the quoting
        ' does not break the statement or change the value.
        Assert.Equal({"5", "O'Neil"}, {CStr(oRow("Mes")), CStr(oRow("Tipo"))})
        ' No invoice report is stored, so GetFacturas is expected to throw a plain Exception whose
        ' message starts with this text.
        Assert.StartsWith("Error al obtener el reporte de facturas:", Assert.Throws(Of Exception)(Function() oDal.GetFacturas(2024, 3)).Message)
    End Sub

    <Fact>
    Public Sub DeleteByClave_RemovesOnlyThatBookAndRow_NothingDeletesNothing_XMLByNameOrEmpty()
        ' The same Row value 2'x is stored under two books, so the delete below shows that
        ' BookCode also restricts the rows removed.
        For Each sRow As String() In {({"B1", "1"}), ({"B1", "2'x"}), ({"B2", "2'x"})}
            oDb.Execute("INSERT INTO ELE_HEADER_INVOICE_DIOT (BookCode, Row) VALUES (@B, @R)", New SqlParameter("@B", sRow(0)), New SqlParameter("@R", sRow(1)))
        Next
        oDb.Execute("INSERT INTO ELE_ARCHIVES (ArchiveName, ArchiveContent) VALUES ('U-1', '<cfdi/>')")
        Dim oDal As New CLS_DIOT_DAL
        oDal.DeleteByClave("B1", "2'x")
        ' With a Nothing book code the method returns Nothing, and the count below shows it
        ' deleted nothing.
        Assert.Null(oDal.DeleteByClave(Nothing, "1"))
        Assert.Equal(0, CInt(oDb.Execute("SELECT COUNT(*) FROM ELE_HEADER_INVOICE_DIOT WHERE BookCode = 'B1' AND Row = '2''x'")))
        ' Only B1/1 and B2/2'x remain.
        Assert.Equal(2, CInt(oDb.Execute("SELECT COUNT(*) FROM ELE_HEADER_INVOICE_DIOT")))
        Assert.Equal("<cfdi/>", oDal.getXMLAuditaNet("U-1"))
        ' A name with no stored archive gives an empty string, not Nothing.
        Assert.Equal("", oDal.getXMLAuditaNet("U-2"))
    End Sub
End Class

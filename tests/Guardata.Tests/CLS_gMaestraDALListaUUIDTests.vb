Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>The batch-import members of CLS_gMaestraDAL: UUID look-ups and the books list.</summary>
Public Class CLS_gMaestraDALListaUUIDTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' The shared fixture sets up the database for every test in the class; the constructor does
    ''' not keep it.
    ''' </summary>
    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub GetListaUUIDGStatus_ReturnsTheStoredUUIDsOfTheListWithTheirStatus()
        ' The rows are written through the system connection string from the global configuration,
        ' and the DAL then reads them with its own connection.
        Dim Cn As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        ' "B'2" contains a quote, so the argument list below must carry it as a doubled quote
        ' inside a SQL literal.
        For Each Row As String() In {New String() {"A-1", "Vigente"}, New String() {"B'2", "Cancelado"}, New String() {"C-3", "Vigente"}}
            SqlHelper.ExecuteNonQuery("INSERT INTO gMaestra (uuid, EstatusSAT) VALUES (@u, @e)", Cn, New SqlParameter("@u", Row(0)), New SqlParameter("@e", Row(1)))
        Next
        Dim oDal As New CLS_gMaestraDAL
        ' The argument is a ready-made SQL list of quoted literals. X-9 is not stored, so it adds
        ' no row. Column 0 holds the UUID and column 1 holds the SAT status.
        Dim dt As DataTable = oDal.GetListaUUIDGStatus("'B''2', 'X-9','A-1'")
        ' The rows are sorted before comparing, because the query's row order is not part of what
        ' is asserted.
        Assert.Equal({"A-1|Vigente", "B'2|Cancelado"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString & "|" & r(1).ToString).OrderBy(Function(s) s).ToArray)
        Assert.Equal({"C-3"}, oDal.GetListaUUIDG("'C-3'").Rows.Cast(Of DataRow).Select(Function(r) r("UUID").ToString).ToArray)
        ' An empty list must not bring back stored rows; the test checks that A-1 is not among
        ' them.
        Assert.Empty(oDal.GetListaUUIDG("").Select("UUID = 'A-1'"))
    End Sub

    <Fact>
    Public Sub AddDTToProcessG_RegistersTheTableUnderTheBookName()
        ' The test gives the DAL its own list before adding anything to it.
        Dim oDal As New CLS_gMaestraDAL With {.BooksList = New List(Of CLS_gMaestraDAL.GuardataBooks)}
        Dim dt As New DataTable
        oDal.BooksList.Add(oDal.AddDTToProcessG(dt, "gComprobante"))
        ' Assert.Same shows that the entry holds the very DataTable that was passed in, not a
        ' copy, under the book name given as TableName.
        Assert.Same(dt, oDal.BooksList.Find(Function(x) x.TableName = "gComprobante").DataContent)
    End Sub
End Class

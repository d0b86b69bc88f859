Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>CLS_gMaestraBAL's cancellation on the satellite, maestra indexes and the automatic reports' queries.</summary>
Partial Public Class CLS_gMaestraBALTests

    ''' <summary>
    ''' Inserts a May 2041 row whose emitter and receptor share one RFC, with the given total, so
    ''' the report queries can group by that RFC.
    ''' </summary>
    Private Shared Function AltaConRfcYTotal(ByVal oBal As CLS_gMaestraBAL, ByVal UUID As String, ByVal Origen As String, ByVal RFC As String, ByVal Total As Double) As Integer
        Dim oInfo As New CLS_gMaestraInfo With {.uuid = UUID, .Origen = Origen, .RFCEmisor = RFC, .RFCReceptor = RFC, .Mes = "Mayo", .Año = 2041, .FechaTimbrado = New Date(2041, 5, 1), .Total = Total}
        Return oBal.gMaestraDAL.Insert(oInfo, oBal.gMaestraDAL.FieldName)
    End Function

    ''' <summary>
    ''' Runs a report query and keeps only the rows of year 2041, which belong to these tests. It
    ''' drops the first two columns and joins the rest with "|". Numbers are written in invariant
    ''' culture, so 9.0 becomes "9" on any locale.
    ''' </summary>
    Private Shared Function Filas(ByVal Sql As String) As String()
        Dim dt As DataTable = SqlHelper.ExecuteDatatable(Sql, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Return (From r As DataRow In dt.Rows Where CInt(r("Anio")) = 2041
                Select String.Join("|", r.ItemArray.Skip(2).Select(Function(v) If(TypeOf v Is String, CStr(v), CDbl(v).ToString(Globalization.CultureInfo.InvariantCulture))))).ToArray
    End Function

    <Fact>
    Public Sub CancelOnSatellite_MarksOnlyItsUUID()
        Dim oBal As New CLS_gMaestraBAL
        Dim iId1 As Integer = AltaConRfcYTotal(oBal, "C2C2C2C2-0000-4000-8000-000000000001", "OtroC2", "AAA010101AAA", 1)
        Dim iId2 As Integer = AltaConRfcYTotal(oBal, "C2C2C2C2-0000-4000-8000-000000000002", "OtroC2", "AAA010101AAA", 1)
        Dim oInfo As New CLS_gMaestraInfo With {.uuid = "C2C2C2C2-0000-4000-8000-000000000001", .FechaCancelacion = New Date(2041, 5, 9), .AcuseCancelado = "acuse"}
        ' The cancellation is matched by UUID. It sets Cancelado, the acuse and the cancellation
        ' date.
        Assert.True(oBal.CancelOnSatellite(oInfo, oBal.gMaestraDAL.FieldName))
        ' The first row reads back cancelled with its acuse and date. The second reads "False||",
        ' with its date still null, so only the matching UUID changed.
        Assert.Equal({"True|acuse|2041-05-09", "False||"}, {iId1, iId2}.Select(Function(i) String.Format("{0}|{1}|{2:yyyy-MM-dd}", CBool(oDb.Execute("SELECT ISNULL(Cancelado, 0) FROM gMaestra WHERE ID = " & i)),
                                                                                                    oDb.Execute("SELECT ISNULL(AcuseCancelado, '') FROM gMaestra WHERE ID = " & i), oDb.Execute("SELECT FechaCancelacion FROM gMaestra WHERE ID = " & i))).ToArray)
        oInfo.uuid = "C2C2C2C2-0000-4000-8000-00000000FFFF"
        ' An unknown UUID updates nothing and returns False.
        Assert.False(oBal.CancelOnSatellite(oInfo, oBal.gMaestraDAL.FieldName))
    End Sub

    <Fact>
    Public Sub ReportQueries_RankTheirOriginByTotalAndProduct()
        Dim oBal As New CLS_gMaestraBAL
        AltaConRfcYTotal(oBal, "C2C2C2C2-0000-4000-8000-000000000011", "Clientes", "CLA010101AAA", 5)
        AltaConRfcYTotal(oBal, "C2C2C2C2-0000-4000-8000-000000000012", "Clientes", "CLB010101AAA", 7)
        AltaConRfcYTotal(oBal, "C2C2C2C2-0000-4000-8000-000000000013", "Clientes", "CLA010101AAA", 4)
        Dim iId As Integer = AltaConRfcYTotal(oBal, "C2C2C2C2-0000-4000-8000-000000000014", "Proveedores", "PRO010101AAA", 100)
        ' Client sales are grouped by RFC and ranked by total. CLA has two invoices, 5 + 4 = 9,
        ' and comes before CLB with one invoice of 7. The supplier row of 100 is left out.
        Assert.Equal({"CLA010101AAA||2|9", "CLB010101AAA||1|7"}, Filas(oBal.gMaestraDAL.GetReporteGetVentasCliente_100(0, Nothing, Nothing)))

        ' The header for the supplier invoice is inserted by hand, and its new id is returned
        ' through SCOPE_IDENTITY for the lines below.
        Dim iComp As Integer = CInt(oDb.Execute("INSERT INTO gComprobanteENC (IdgMaestra, UUID) VALUES (" & iId & ", 'C2C2C2C2-0000-4000-8000-000000000014'); SELECT CAST(SCOPE_IDENTITY() AS INT)"))
        ' Three lines: P1 with 2 units and 20, P2 with 3 units and 60, and P1 again with 1 unit
        ' and 10.
        oDb.Execute("INSERT INTO gComprobanteDET (ComprobanteId, NoIdentificacion, Descripcion, Cantidad, Importe) VALUES (" & iComp & ", 'P1', 'Tornillo', 2, 20), (" & iComp & ", 'P2', 'Tuerca', 3, 60), (" & iComp & ", 'P1', 'Tornillo', 1, 10)")
        ' Purchases are summed per product: P1 gives 2 + 1 = 3 units and 20 + 10 = 30. P2's 60
        ' ranks it first.
        Assert.Equal({"P2|Tuerca|3|60", "P1|Tornillo|3|30"}, Filas(oBal.gMaestraDAL.GetReporteGetComprasProducto_100(0, Nothing, Nothing, Nothing)))
        ' No client invoice has lines, so the product sales report has no rows for 2041.
        Assert.Empty(Filas(oBal.gMaestraDAL.GetReporteGetVentasProducto_100(0, Nothing)))
    End Sub

    <Fact>
    Public Sub CreateAnioMesOrigenIndex_CreatesItOnce()
        Dim oBal As New CLS_gMaestraBAL
        Assert.True(oBal.CreateAnioMesOrigenIndex())
        ' Creating the same index again throws; Assert.Throws requires the exact Exception type.
        Assert.Throws(Of Exception)(Function() oBal.CreateAnioMesOrigenIndex())
    End Sub
End Class

''' <summary>CLS_gMaestraBAL's status change, SAT page and book schema.</summary>
Partial Public Class CLS_gMaestraBALTests

    <Fact>
    Public Sub ActualizarFechaCambioEstatus_SavesTheStatusOfItsRowOnly()
        Dim oBal As New CLS_gMaestraBAL
        Dim iId1 As Integer = AltaConRfcYTotal(oBal, "C2C2C2C2-0000-4000-8000-000000000021", "OtroC2", "AAA010101AAA", 1)
        Dim iId2 As Integer = AltaConRfcYTotal(oBal, "C2C2C2C2-0000-4000-8000-000000000022", "OtroC2", "AAA010101AAA", 1)
        ' The status change is keyed by ID. It saves Cancelado and Informacion and stamps
        ' FechaCambioEstatus.
        Assert.True(oBal.ActualizarFechaCambioEstatus(New CLS_gMaestraInfo With {.ID = iId1, .Cancelado = True, .Informacion = "Actualización de estatus a CANCELADO", .IsValid = True}))
        ' The last field is whether FechaCambioEstatus is set. The untouched row reads
        ' "False||False".
        Assert.Equal({"True|Actualización de estatus a CANCELADO|True", "False||False"}, {iId1, iId2}.Select(Function(i) String.Format("{0}|{1}|{2}",
            CBool(oDb.Execute("SELECT ISNULL(Cancelado, 0) FROM gMaestra WHERE ID = " & i)), oDb.Execute("SELECT ISNULL(Informacion, '') FROM gMaestra WHERE ID = " & i),
            Not IsDBNull(oDb.Execute("SELECT FechaCambioEstatus FROM gMaestra WHERE ID = " & i)))).ToArray)
        ' An id with no row updates nothing and returns False.
        Assert.False(oBal.ActualizarFechaCambioEstatus(New CLS_gMaestraInfo With {.ID = -5}))
    End Sub

    <Fact>
    Public Sub Comprobantes_Sat_Paginado_ReadsThePageOfItsOriginAndDates()
        Dim oBal As New CLS_gMaestraBAL
        ' Three SATC2 rows stamped on days 1, 2 and 3 of one month.
        Dim Ids = {1, 2, 3}.Select(Function(i) oBal.gMaestraDAL.Insert(New CLS_gMaestraInfo With {.uuid = "C2C2C2C2-0000-4000-8000-00000000003" & i, .Origen = "SATC2", .FechaTimbrado = New Date(2042, 3, i)}, oBal.gMaestraDAL.FieldName)).ToArray
        ' A row of another origin on day 2 must not show up in the SATC2 pages.
        oBal.gMaestraDAL.Insert(New CLS_gMaestraInfo With {.uuid = "C2C2C2C2-0000-4000-8000-000000000039", .Origen = "OTROC2", .FechaTimbrado = New Date(2042, 3, 2)}, oBal.gMaestraDAL.FieldName)
        ' The first two strings are the page number and the page size; the result is the IDs of
        ' the page.
        Dim Pagina = Function(n As String, t As String, f1 As Date, f2 As Date) oBal.Comprobantes_Sat_Paginado(n, t, 0, f1, f2, "SATC2").Rows.Cast(Of DataRow).Select(Function(r) CInt(r("ID"))).ToArray
        ' Page 2 of size 2 over the three days holds only the third row.
        Assert.Equal({Ids(2)}, Pagina("2", "2", New Date(2042, 3, 1), New Date(2042, 3, 3)))
        ' From day 2 to day 3 there are two rows, so page 1 of size 5 holds both, in date order.
        Assert.Equal({Ids(1), Ids(2)}, Pagina("1", "5", New Date(2042, 3, 2), New Date(2042, 3, 3)))
    End Sub

    <Fact>
    Public Sub GetTableSchemaG_GivesTheColumnsOfTheHeaderOrDetail()
        Dim oBal As New CLS_gMaestraBAL
        ' The same book name yields the header's columns with "E" and the detail's columns with
        ' "D".
        Dim dtE As DataTable = oBal.GetTableSchemaG("gComprobanteENC", "E")
        Dim dtD As DataTable = oBal.GetTableSchemaG("gComprobanteENC", "D")
        ' Only the structure is returned, with no data rows.
        Assert.Equal({0, 0}, {dtE.Rows.Count, dtD.Rows.Count})
        Assert.True(dtE.Columns.Contains("IdgMaestra") AndAlso Not dtE.Columns.Contains("ComprobanteId"))
        Assert.True(dtD.Columns.Contains("ComprobanteId") AndAlso Not dtD.Columns.Contains("IdgMaestra"))
        ' A book that does not exist makes the call throw.
        Assert.ThrowsAny(Of Exception)(Function() oBal.GetTableSchemaG("NoExisteLibro", "E"))
    End Sub
End Class

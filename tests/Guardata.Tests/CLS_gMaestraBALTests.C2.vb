Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>CLS_gMaestraBAL's cancellation on the satellite, maestra indexes and the automatic reports' queries.</summary>
Partial Public Class CLS_gMaestraBALTests

    Private Shared Function AltaC2(ByVal oBal As CLS_gMaestraBAL, ByVal UUID As String, ByVal Origen As String, ByVal RFC As String, ByVal Total As Double) As Integer
        Dim oInfo As New CLS_gMaestraInfo With {.uuid = UUID, .Origen = Origen, .RFCEmisor = RFC, .RFCReceptor = RFC, .Mes = "Mayo", .Año = 2041, .FechaTimbrado = New Date(2041, 5, 1), .Total = Total}
        Return oBal.gMaestraDAL.Insert(oInfo, oBal.gMaestraDAL.FieldName)
    End Function

    Private Shared Function Filas(ByVal Sql As String) As String()
        Dim dt As DataTable = SqlHelper.ExecuteDatatable(Sql, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Return (From r As DataRow In dt.Rows Where CInt(r("Anio")) = 2041
                Select String.Join("|", r.ItemArray.Skip(2).Select(Function(v) If(TypeOf v Is String, CStr(v), CDbl(v).ToString(Globalization.CultureInfo.InvariantCulture))))).ToArray
    End Function

    <Fact>
    Public Sub CancelOnSatellite_MarksOnlyItsUUID()
        Dim oBal As New CLS_gMaestraBAL
        Dim iId1 As Integer = AltaC2(oBal, "C2C2C2C2-0000-4000-8000-000000000001", "Clientes", "AAA010101AAA", 1)
        Dim iId2 As Integer = AltaC2(oBal, "C2C2C2C2-0000-4000-8000-000000000002", "Clientes", "AAA010101AAA", 1)
        Dim oInfo As New CLS_gMaestraInfo With {.uuid = "C2C2C2C2-0000-4000-8000-000000000001", .FechaCancelacion = New Date(2041, 5, 9), .AcuseCancelado = "acuse"}
        Assert.True(oBal.CancelOnSatellite(oInfo, oBal.gMaestraDAL.FieldName))
        Assert.Equal({"True|acuse|2041-05-09", "False||"}, {iId1, iId2}.Select(Function(i) String.Format("{0}|{1}|{2:yyyy-MM-dd}", CBool(oDb.Execute("SELECT ISNULL(Cancelado, 0) FROM gMaestra WHERE ID = " & i)),
                                                                                                    oDb.Execute("SELECT ISNULL(AcuseCancelado, '') FROM gMaestra WHERE ID = " & i), oDb.Execute("SELECT FechaCancelacion FROM gMaestra WHERE ID = " & i))).ToArray)
        oInfo.uuid = "C2C2C2C2-0000-4000-8000-00000000FFFF"
        Assert.False(oBal.CancelOnSatellite(oInfo, oBal.gMaestraDAL.FieldName))
    End Sub

    <Fact>
    Public Sub ReportQueries_RankTheirOriginByTotalAndProduct()
        Dim oBal As New CLS_gMaestraBAL
        AltaC2(oBal, "C2C2C2C2-0000-4000-8000-000000000011", "Clientes", "CLA010101AAA", 5)
        AltaC2(oBal, "C2C2C2C2-0000-4000-8000-000000000012", "Clientes", "CLB010101AAA", 7)
        AltaC2(oBal, "C2C2C2C2-0000-4000-8000-000000000013", "Clientes", "CLA010101AAA", 4)
        Dim iId As Integer = AltaC2(oBal, "C2C2C2C2-0000-4000-8000-000000000014", "Proveedores", "PRO010101AAA", 100)
        Assert.Equal({"CLA010101AAA||2|9", "CLB010101AAA||1|7"}, Filas(oBal.gMaestraDAL.GetReporteGetVentasCliente_100(0, Nothing, Nothing)))

        Dim iComp As Integer = CInt(oDb.Execute("INSERT INTO gComprobanteENC (IdgMaestra, UUID) VALUES (" & iId & ", 'C2C2C2C2-0000-4000-8000-000000000014'); SELECT CAST(SCOPE_IDENTITY() AS INT)"))
        oDb.Execute("INSERT INTO gComprobanteDET (ComprobanteId, NoIdentificacion, Descripcion, Cantidad, Importe) VALUES (" & iComp & ", 'P1', 'Tornillo', 2, 20), (" & iComp & ", 'P2', 'Tuerca', 3, 60), (" & iComp & ", 'P1', 'Tornillo', 1, 10)")
        Assert.Equal({"P2|Tuerca|3|60", "P1|Tornillo|3|30"}, Filas(oBal.gMaestraDAL.GetReporteGetComprasProducto_100(0, Nothing, Nothing, Nothing)))
        Assert.Empty(Filas(oBal.gMaestraDAL.GetReporteGetVentasProducto_100(0, Nothing)))
    End Sub

    <Fact>
    Public Sub CreateAnioMesOrigenIndex_CreatesItOnce()
        Dim oBal As New CLS_gMaestraBAL
        Assert.True(oBal.CreateAnioMesOrigenIndex())
        Assert.Throws(Of Exception)(Function() oBal.CreateAnioMesOrigenIndex())
    End Sub
End Class

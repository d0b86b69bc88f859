Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>CLS_gMaestraBAL's tables by month and UUID, agrupaciones, pólizas and Delete.</summary>
Partial Public Class CLS_gMaestraBALTests

    ''' <summary>
    ''' Inserts a gMaestra row for 2032 with the given month, an XML text built from the UUID and
    ''' the given agrupación, using the data class's field-name map. It returns the new id.
    ''' </summary>
    Private Shared Function AltaConAgrupacion(ByVal oBal As CLS_gMaestraBAL, ByVal UUID As String, ByVal Origen As String, ByVal Agrupacion As Integer, Optional ByVal Mes As String = "Agosto") As Integer
        Dim oInfo As New CLS_gMaestraInfo With {.uuid = UUID, .Origen = Origen, .Mes = Mes, .Año = 2032, .FechaTimbrado = New Date(2032, 8, 1), .XML = "<cfdi " & UUID & "/>", .AgrupacionId = Agrupacion}
        Return oBal.gMaestraDAL.Insert(oInfo, oBal.gMaestraDAL.FieldName)
    End Function

    <Fact>
    Public Sub Tables_ReadTheRowsOfTheirMonthOrUUIDAndOrigin()
        Dim oBal As New CLS_gMaestraBAL
        Dim iId1 As Integer = AltaConAgrupacion(oBal, "B5B5B5B5-0000-4000-8000-000000000001", "Clientes", 0)
        Dim iId2 As Integer = AltaConAgrupacion(oBal, "B5B5B5B5-0000-4000-8000-000000000002", "Proveedores", 0)

        ' False leaves the XML column out. The origins are passed as an already quoted,
        ' comma-separated list.
        Dim dt As DataTable = oBal.GetEntityObjectsbyMesAño2Dt("Agosto", 2032, False, oBal.gMaestraDAL.FieldName, "'Clientes','Proveedores'")
        ' The ID column is read as Long, and the two rows come back in insertion order.
        Assert.Equal({CLng(iId1), CLng(iId2)}, dt.Rows.Cast(Of DataRow).Select(Function(r) CLng(r("ID"))).ToArray)
        Assert.False(dt.Columns.Contains("XML"))
        ' With True the XML column is present. The UUID and the quoted origin pick out one row.
        dt = oBal.GetEntitydtbyUUID(True, oBal.gMaestraDAL.FieldName, "B5B5B5B5-0000-4000-8000-000000000002", "'Proveedores'")
        Assert.Equal("<cfdi B5B5B5B5-0000-4000-8000-000000000002/>", dt.Rows.Cast(Of DataRow).Single()("XML"))
        ' The same UUID asked under the other origin gives no rows, so the origin filter applies
        ' even to an exact UUID.
        Assert.Equal(0, oBal.GetEntitydtbyUUID(True, oBal.gMaestraDAL.FieldName, "B5B5B5B5-0000-4000-8000-000000000002", "'Clientes'").Rows.Count)
    End Sub

    <Fact>
    Public Sub Agrupaciones_MoveTheirRowsAndPolizasAndDeleteChangeOnlyTheirIds()
        Dim oBal As New CLS_gMaestraBAL
        Dim iId1 As Integer = AltaConAgrupacion(oBal, "B5B5B5B5-0000-4000-8000-000000000011", "Clientes", 551, "Septiembre")
        Dim iId2 As Integer = AltaConAgrupacion(oBal, "B5B5B5B5-0000-4000-8000-000000000012", "Clientes", 552, "Septiembre")
        ' Agrupación 551 has a row; 553 has none yet.
        Assert.True(oBal.ExistenFacturas(551))
        Assert.False(oBal.ExistenFacturas(553))
        Using oTran As New CLS_SqlCommandWithTransaction(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            ' The new id comes first and the old id second: 551 becomes 553 on one row, and 552 is
            ' untouched, as the check below shows.
            Assert.Equal(1, oBal.UpdateIdAgrupaciones(553, 551, oTran))
            oTran.CommitTransaction()
        End Using
        Assert.Equal({553, 552}, {CInt(oDb.Execute("SELECT AgrupacionId FROM gMaestra WHERE ID = " & iId1)), CInt(oDb.Execute("SELECT AgrupacionId FROM gMaestra WHERE ID = " & iId2))})

        ' Both rows are marked as having a póliza so that un-marking one of them can be told
        ' apart.
        oDb.Execute("UPDATE gMaestra SET PolizaGenerada = 1, FechaGeneracionPoliza = '2032-08-02' WHERE ID IN (" & iId1 & "," & iId2 & ")")
        ' DesmarcarPoliza takes the ids as strings. It clears the flag and nulls the generation
        ' date of the listed row only.
        Assert.True(oBal.DesmarcarPoliza(New List(Of String) From {CStr(iId1)}))
        Assert.False(CBool(oDb.Execute("SELECT PolizaGenerada FROM gMaestra WHERE ID = " & iId1)))
        Assert.True(IsDBNull(oDb.Execute("SELECT FechaGeneracionPoliza FROM gMaestra WHERE ID = " & iId1)))
        Assert.True(CBool(oDb.Execute("SELECT PolizaGenerada FROM gMaestra WHERE ID = " & iId2)))

        ' Delete returns 1 and removes just its own id.
        Assert.Equal(1, oBal.Delete(iId1))
        Assert.Equal({0, 1}, {CInt(oDb.Execute("SELECT COUNT(*) FROM gMaestra WHERE ID = " & iId1)), CInt(oDb.Execute("SELECT COUNT(*) FROM gMaestra WHERE ID = " & iId2))})
    End Sub

    <Fact>
    Public Sub AltergMaestra_AddsTheColumnsTheBookLacks()
        ' One column is dropped so that AltergMaestra has exactly one column to add back.
        oDb.Execute("ALTER TABLE gMaestra DROP COLUMN numOrden")
        Dim sColumnas As String = "SELECT COUNT(*) FROM information_schema.Columns WHERE TABLE_NAME = 'gMaestra'"
        Dim iAntes As Integer = CInt(oDb.Execute(sColumnas))
        Dim oBal As New CLS_gMaestraBAL
        oBal.AltergMaestra()
        Assert.Equal(iAntes + 1, CInt(oDb.Execute(sColumnas)))
        Assert.Equal(1, CInt(oDb.Execute(sColumnas & " AND COLUMN_NAME = 'numOrden'")))
        ' A second run adds nothing, leaving the column count at its previous value plus one.
        oBal.AltergMaestra()
        Assert.Equal(iAntes + 1, CInt(oDb.Execute(sColumnas)))
    End Sub
End Class

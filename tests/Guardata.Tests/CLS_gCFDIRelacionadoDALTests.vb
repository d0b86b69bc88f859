Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>The related-CFDI book (gCFDIRelacionado) through its data-layer class.</summary>
Public Class CLS_gCFDIRelacionadoDALTests
    Implements IClassFixture(Of SqlServerFixture)

    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub Insert_ReadsBackByOperation_UpdateChangesIt_DeleteByOperationCountsRows()
        Dim oDal As New CLS_gCFDIRelacionadoDAL
        ' Two related UUIDs go under operation 41 and one under 42, so the reads and the delete
        ' can be checked per operation.
        Dim iId As Integer = oDal.Insert(New CLS_gCFDIRelacionadoInfo With {.OperacionId = 41, .UUID = "AAAA-1"})
        oDal.Insert(New CLS_gCFDIRelacionadoInfo With {.OperacionId = 41, .UUID = "AAAA-2"})
        oDal.Insert(New CLS_gCFDIRelacionadoInfo With {.OperacionId = 42, .UUID = "BBBB-1"})
        Dim lRead As List(Of CLS_gCFDIRelacionadoInfo) = oDal.GetEntityObjects(41)
        ' The UUIDs are sorted before comparing because the test does not rely on the read order.
        Assert.Equal({"AAAA-1", "AAAA-2"}, lRead.Select(Function(r) r.UUID).OrderBy(Function(s) s))
        Dim oFirst As CLS_gCFDIRelacionadoInfo = lRead.Single(Function(r) r.Id = iId)
        Assert.Equal(41, oFirst.OperacionId)

        oFirst.UUID = "CCCC-1"
        ' Unlike the row counts returned by other data classes here, this Update returns the row's
        ' id.
        Assert.Equal(iId, oDal.Update(oFirst))
        Assert.Contains(oDal.GetEntityObjects(41), Function(r) r.Id = iId AndAlso r.UUID = "CCCC-1")

        ' Deleting operation 41 returns 2, its two rows, and leaves the single row of operation
        ' 42.
        Assert.Equal(2, oDal.DeleteByOperacionId(41))
        Assert.Empty(oDal.GetEntityObjects(41))
        Assert.Single(oDal.GetEntityObjects(42))
    End Sub
End Class

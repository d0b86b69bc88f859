Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Multiempresa
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>The bulk import's log: one run with the outcome of each file.</summary>
Public Class CLS_BitacoraMultiempresa_BALTests
    Implements IClassFixture(Of SqlServerFixture)

    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub Save_WritesTheRunAndItsFilesLinkedToIt()
        ' A run with its counters and two file outcomes, one imported and one in error with a
        ' message.
        Dim oInfo As New CLS_BitacoraMultiempresa_Info With {.FechaEjecucion = New Date(2024, 2, 1, 8, 0, 0), .RFC = "AAA010101AAA", .NumBuscados = 2, .NumError = 1, .NumImportados = 1,
            .details = New List(Of CLS_BitacoraMultiempresa_Info.detailsInfo) From {
                New CLS_BitacoraMultiempresa_Info.detailsInfo With {.UUID = "55555555-EEEE-4000-8000-000000000001", .Archivo = "a.xml", .Status = "Importado"},
                New CLS_BitacoraMultiempresa_Info.detailsInfo With {.UUID = "55555555-EEEE-4000-8000-000000000002", .Archivo = "b.xml", .Status = "Error", .Mensaje = "XML no válido"}}}

        ' Save returns the run's NUM_DOC, which the detail rows carry as IdBitacora.
        Dim iId As Integer = New CLS_BitacoraMultiempresa_BAL().Save(oInfo)

        Dim sConn As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        Dim oRun As DataRow = SqlHelper.ExecuteDatatable("SELECT * FROM gBitacoraMultiempresa WHERE NUM_DOC = @Id", sConn, New SqlClient.SqlParameter("@Id", iId)).Rows(0)
        Assert.Equal("AAA010101AAA", oRun("RFC"))
        Assert.Equal(New Date(2024, 2, 1, 8, 0, 0), CDate(oRun("FechaEjecucion")))
        Assert.Equal(1, CInt(oRun("NumError")))
        ' FechaTerminacion was never set, so it is stored as NULL.
        Assert.True(IsDBNull(oRun("FechaTerminacion")))
        ' Ordering by Archivo puts a.xml first, so the statuses read Importado and then Error.
        Dim dtFiles As DataTable = SqlHelper.ExecuteDatatable("SELECT Archivo, Status, Mensaje FROM gBitacoraMultiempresaDET WHERE IdBitacora = @Id ORDER BY Archivo", sConn, New SqlClient.SqlParameter("@Id", iId))
        Assert.Equal({"Importado", "Error"}, dtFiles.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Status"))).ToArray)
        Assert.Equal("XML no válido", dtFiles.Rows(1)("Mensaje"))
    End Sub
End Class

Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>The expense-observations book (gMaestraObservaciones) through its data-layer class.</summary>
Public Class CLS_gMaestraObservaciones_DALTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' The fixture is kept so the status test can insert rows through oDb.Execute.
    ''' </summary>
    Private ReadOnly oDb As SqlServerFixture

    Public Sub New(ByVal Db As SqlServerFixture)
        oDb = Db
    End Sub

    <Fact>
    Public Sub Insert_ReadsBackByIdAndUUID_UpdateChangesIt_UnknownUUIDGivesNothing()
        Dim oDal As New CLS_gMaestraObservaciones_DAL
        ' Nothing is passed as the transaction. The observations that are left unset must read
        ' back as empty strings, as the next assertion checks.
        Dim iId As Integer = oDal.Insert(New CLS_gMaestraObservaciones_Info With {.UUID = "U-1", .Observaciones1 = "uno", .Observaciones5 = "cinco"}, Nothing)
        Dim oRead As CLS_gMaestraObservaciones_Info = oDal.GetEntityObject(iId)
        Assert.Equal({"U-1", "uno", "", "", "", "cinco"}, {oRead.UUID, oRead.Observaciones1, oRead.Observaciones2, oRead.Observaciones3, oRead.Observaciones4, oRead.Observaciones5})

        oRead.Observaciones2 = "dos"
        ' Update returns the number of rows it changed, which is one.
        Assert.Equal(1, oDal.Update(oRead, Nothing))
        Assert.Equal("dos", oDal.GetEntityObjectByUUID("U-1", Nothing).Observaciones2)
        ' GetObservacionesId returns the same Id that Insert gave for this UUID.
        Assert.Equal(iId, oDal.GetObservacionesId("U-1", Nothing))

        ' A UUID containing a quote and not stored gives Nothing from the object look-up and 0
        ' from the Id look-up.
        Assert.Null(oDal.GetEntityObjectByUUID("O'Neil", Nothing))
        Assert.Equal(0, oDal.GetObservacionesId("O'Neil", Nothing))
    End Sub

    <Fact>
    Public Sub Insert_InTransactionIsSeenInsideIt_AndGoneWhenNotCommitted()
        Dim oDal As New CLS_gMaestraObservaciones_DAL
        ' No commit is made inside the block, so the insert is rolled back when the transaction is
        ' disposed.
        Using oTransaction As New CLS_SqlCommandWithTransaction(oDal.ConnectionString)
            Dim iId As Integer = oDal.Insert(New CLS_gMaestraObservaciones_Info With {.UUID = "U-TX", .Observaciones1 = "tx"}, oTransaction)
            Assert.Equal(iId, oDal.GetObservacionesId("U-TX", oTransaction))
            Assert.Equal("tx", oDal.GetEntityObjectByUUID("U-TX", oTransaction).Observaciones1)
        End Using
        ' The Id look-up gives 0 once the uncommitted row is gone.
        Assert.Equal(0, oDal.GetObservacionesId("U-TX", Nothing))
    End Sub

    <Fact>
    Public Sub ComprobanteTienePago_PaidOrPartlyPaidIgnoringCaseAndSpaces_OtherwiseFalse_NoStatusIsFalse_BlankUUIDFails()
        ' " pagado " has surrounding spaces and lower case, so a true result shows that the status
        ' is compared after trimming and without regard to case.
        For Each sRow As String() In {({"P-1", " pagado "}), ({"P-2", "Pagado Parcialmente"}), ({"P-3", "Pendiente"})}
            ' These rows are written directly with only UUID and Estatus set.
            oDb.Execute("INSERT INTO gMaestraObservaciones (UUID, Estatus) VALUES (@U, @E)", New SqlParameter("@U", sRow(0)), New SqlParameter("@E", sRow(1)))
        Next
        Dim oDal As New CLS_gMaestraObservaciones_DAL
        ' P-4 is written through the DAL with no Estatus at all.
        oDal.Insert(New CLS_gMaestraObservaciones_Info With {.UUID = "P-4", .Observaciones1 = "sin estatus"}, Nothing)
        Assert.True(oDal.ComprobanteTienePago("P-1"))
        Assert.True(oDal.ComprobanteTienePago("P-2"))
        Assert.False(oDal.ComprobanteTienePago("P-3"))
        Assert.False(oDal.ComprobanteTienePago("P-4"))
        ' A UUID with no row at all also yields False rather than an error.
        Assert.False(oDal.ComprobanteTienePago("P-9"))
        ' A blank UUID is rejected with an Exception instead of returning False.
        Assert.Throws(Of Exception)(Function() oDal.ComprobanteTienePago(" "))
    End Sub
End Class

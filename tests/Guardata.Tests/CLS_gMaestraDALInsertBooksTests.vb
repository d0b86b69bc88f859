Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>The batch insert of CLS_gMaestraDAL (InsertBooksG): each table's batch-local ids are shifted by the first folio of its book.</summary>
Public Class CLS_gMaestraDALInsertBooksTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' xUnit builds one SqlServerFixture per test class and hands it to this constructor, so the
    ''' database setup is in place before any test here runs, even though the instance is not kept.
    ''' </summary>
    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub InsertBooksG_ShiftsTheOrderAddendaAndItsDetailsByTheOrderBase()
        ' The test supplies its own empty BooksList, turns IsMisatix on and sets IdAddendanumOrden
        ' to 1 before any table is added or InsertBooksG is called.
        Dim oDal As New CLS_gMaestraDAL With {.BooksList = New List(Of CLS_gMaestraDAL.GuardataBooks), .IsMisatix = True, .IdAddendanumOrden = 1}
        ' Each of these names becomes a book whose last folio is 40 and which is not locked, so
        ' every book the batch insert resolves starts from the same base.
        For Each sLibro As String In {"Maestra", "gComprobante", "gImpuestoTras", "gImpuestoRet", "gPago", "gPagoDocto", "gPagoImpuesto", "gPagoTras", "gPagoRet", "tRecibo",
                                      "gComercioExterior", "gComercioExteriorMercancia", "gMercanciaDescEspecifica", "gImpuestoProducto", "gAddendaOrden", "ValesDeDespensaCOM"}
            ' Both statements run in one batch and share @N: the second finds the new book's Id by
            ' name to attach its folio row.
            SqlHelper.ExecuteNonQuery("INSERT INTO eBooks (Name, HeaderTable, DetailTable, PrimaryKey) VALUES (@N, 'gMaestra', 'gComprobanteDET', 'ID'); INSERT INTO eBook_Conf_Bloq (BookId, UltimoFolio, Bloqueado) SELECT Id, 40, 0 FROM eBooks WHERE Name = @N",
                                      oDal.ConnectionString, New SqlClient.SqlParameter("@N", sLibro))
        Next
        ' These tables have no columns and no rows, so the shift has nothing to change in them;
        ' they are only listed next to the addenda tables.
        For Each sTabla As String In {"Maestra", "gComprobante", "gComprobanteDET", "gImpuestoProducto", "gImpuestoTras", "gImpuestoRet", "gPago", "gPagoDocto", "gPagoImpuesto", "gPagoTras",
                                      "gPagoRet", "tRecibo", "gComercioExterior", "gComercioExteriorMercancia", "gMercanciaDescEspecifica", "ValesDeDespensaCOM", "ValesDeDespensaCOMDET"}
            ' AddDTToProcessG returns the entry, and the test adds it to BooksList itself.
            oDal.BooksList.Add(oDal.AddDTToProcessG(New DataTable(sTabla), sTabla))
        Next
        ' Each pair is a table name and its single Integer id column; gAddendaOrdenDET gets no
        ' book of its own in the loop above.
        For Each oTabla As String() In {New String() {"gAddendaOrden", "IdAddendanumOrden"}, New String() {"gAddendaOrdenDET", "IdAddendanumOrdenDET"}}
            Dim dt As New DataTable(oTabla(0))
            dt.Columns.Add(oTabla(1), GetType(Integer))
            ' One row whose batch-local id is 0.
            dt.Rows.Add(0)
            oDal.BooksList.Add(oDal.AddDTToProcessG(dt, oTabla(0)))
        Next
        ' InsertBooksG changes the ids inside the listed DataTables, which is why the assertion
        ' reads them from the same table objects.
        oDal.InsertBooksG()
        ' Both rows held 0 and both books start at 40; the expected 41 for each shows that the
        ' detail table gets the same shift as its header.
        Assert.Equal({41, 41}, {"gAddendaOrden", "gAddendaOrdenDET"}.Select(Function(s) CInt(oDal.BooksList.Find(Function(x) x.TableName = s).DataContent.Rows(0)(0))).ToArray)
    End Sub
End Class

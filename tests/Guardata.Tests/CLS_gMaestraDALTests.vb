Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>The master ledger of invoices (gMaestra): a row written by Insert reads back by its UUID, and Update rewrites it.</summary>
Public Class CLS_gMaestraDALTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' The shared fixture sets up the database for every test in the class; the constructor does
    ''' not keep it.
    ''' </summary>
    Public Sub New(ByVal Db As SqlServerFixture)
    End Sub

    ''' <summary>
    ''' Builds a fully filled March 2023 invoice for the given UUID, with Cancelado set. FechaPago
    ''' and IsValid are left unset, so the read-back can check their defaults.
    ''' </summary>
    Private Shared Function Factura(ByVal UUID As String) As CLS_gMaestraInfo
        Return New CLS_gMaestraInfo With {.uuid = UUID, .Serie = "A", .Folio = "101", .Origen = "Clientes", .TipoComprobante = "I", .RFCEmisor = "AAA010101AAA",
            .RazonSocialReceptor = "Cliente Uno", .FechaTimbrado = New Date(2023, 3, 5, 10, 30, 0), .Año = 2023, .Mes = "Marzo", .Subtotal = 100, .Iva = 16, .Total = 116, .Cancelado = True}
    End Function

    <Fact>
    Public Sub Insert_RowReadsBackByUUID_UnknownUUIDGivesNothing()
        Dim oDal As New CLS_gMaestraDAL
        ' Insert returns the new row's ID, and it must be positive.
        Dim iId As Integer = oDal.Insert(Factura("11111111-AAAA-4000-8000-000000000001"), oDal.FieldName)
        Assert.True(iId > 0)

        Dim oRead As CLS_gMaestraInfo = oDal.GetEntityObjectsByUUID("11111111-AAAA-4000-8000-000000000001", oDal.FieldName)
        Assert.Equal(iId, oRead.ID)
        ' Serie and Folio are compared as one string, "A" followed by "101".
        Assert.Equal("A101", oRead.Serie & oRead.Folio)
        Assert.Equal("Cliente Uno", oRead.RazonSocialReceptor)
        Assert.Equal(New Date(2023, 3, 5, 10, 30, 0), oRead.FechaTimbrado)
        Assert.Equal(2023, oRead.Año)
        Assert.Equal(116.0, oRead.Total)
        Assert.True(oRead.Cancelado)
        ' IsValid was never set on the invoice and reads back False.
        Assert.False(oRead.IsValid)
        ' A payment date that was never written comes back as Date.MinValue, not as Nothing.
        Assert.Equal(Date.MinValue, oRead.FechaPago)
        ' An unknown UUID yields Nothing rather than an empty object.
        Assert.Null(oDal.GetEntityObjectsByUUID("11111111-AAAA-4000-8000-00000000FFFF", oDal.FieldName))
    End Sub

    <Fact>
    Public Sub Update_RewritesTheRowOfItsID_UnsetStampDateKeepsTheStoredOne()
        Dim oDal As New CLS_gMaestraDAL
        Dim oInfo As CLS_gMaestraInfo = Factura("11111111-AAAA-4000-8000-000000000002")
        ' The ID returned by Insert is stored on the object, because Update finds the row by this
        ' ID.
        oInfo.ID = oDal.Insert(oInfo, oDal.FieldName)
        oInfo.Total = 232.5
        oInfo.Cancelado = False
        ' In Visual Basic, Nothing for a Date is Date.MinValue. The test expects this unset value
        ' to leave the stored stamp date untouched, as the assertion on FechaTimbrado below
        ' checks.
        oInfo.FechaTimbrado = Nothing
        oInfo.FechaPago = New Date(2023, 4, 1)

        ' Update returns the number of rows it changed: exactly one here.
        Assert.Equal(1, oDal.Update(oInfo, oDal.FieldName))
        Dim oRead As CLS_gMaestraInfo = oDal.GetEntityObjectsByUUID("11111111-AAAA-4000-8000-000000000002", oDal.FieldName)
        Assert.Equal(232.5, oRead.Total)
        Assert.False(oRead.Cancelado)
        Assert.Equal(New Date(2023, 4, 1), oRead.FechaPago)
        Assert.Equal(New Date(2023, 3, 5, 10, 30, 0), oRead.FechaTimbrado)
        ' Mes was not changed on the object and still reads back as "Marzo".
        Assert.Equal("Marzo", oRead.Mes)
    End Sub
    <Fact>
    Public Sub InsertAndUpdateInTransaction_WriteOnCommitOnly()
        Dim oDal As New CLS_gMaestraDAL
        Dim oInfo As CLS_gMaestraInfo = Factura("11111111-AAAA-4000-8000-000000000003")
        ' The Using block ends without CommitTransaction, so disposing the transaction must
        ' discard both the insert and the update.
        Using oTransaction As New CLS_SqlCommandWithTransaction(oDal.ConnectionString)
            oInfo.ID = oDal.Insert(oInfo, oTransaction)
            oInfo.PolizaGenerada = True
            oInfo.FechaGeneracionPoliza = New Date(2023, 7, 1)
            Assert.Equal(1, oDal.Update(oInfo, oTransaction))
            ' A read through the same transaction sees the row that is not yet committed.
            Assert.Equal(oInfo.ID, oDal.GetEntityObjectsByUUID("11111111-AAAA-4000-8000-000000000003", oTransaction).ID)
        End Using
        ' Outside the transaction the row does not exist, which shows the first block was rolled
        ' back.
        Assert.Null(oDal.GetEntityObjectsByUUID("11111111-AAAA-4000-8000-000000000003", oDal.FieldName))

        ' oInfo still carries PolizaGenerada and its date from the rolled-back update, so this
        ' committed Insert writes them directly.
        Using oTransaction As New CLS_SqlCommandWithTransaction(oDal.ConnectionString)
            oInfo.ID = oDal.Insert(oInfo, oTransaction)
            oTransaction.CommitTransaction()
        End Using
        Dim oRead As CLS_gMaestraInfo = oDal.GetEntityObjectsByUUID("11111111-AAAA-4000-8000-000000000003", oDal.FieldName)
        Assert.True(oRead.PolizaGenerada)
        Assert.Equal(New Date(2023, 7, 1), oRead.FechaGeneracionPoliza)
        Assert.Equal(116.0, oRead.Total)
    End Sub

    <Fact>
    Public Sub InsertWithoutFieldNames_WritesTheYear_MisatixListsTheMonthsClientsByFolio()
        Dim oDal As New CLS_gMaestraDAL
        ' This book catalog row, whose header table is gMaestra, is added before any Insert in
        ' this test runs.
        SqlHelper.ExecuteNonQuery("INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES ('egR_PROVEEDORES', 'gMaestra', 'ID')", oDal.ConnectionString)
        ' This sets a process-wide global user with initials ZZ, which stays in place for later
        ' tests.
        LORVAVEX.PROCNASA.GLOBAL.gUsuario = New LORVAVEX.PROCNASA.BusinessLayer.CLS_USUARIO With {.Iniciales = "ZZ"}
        ' The UUIDs are inserted out of order (13, 11, 12), so the sorted result below shows an
        ' ordering by folio and not by insert order.
        For Each oInfo As CLS_gMaestraInfo In {Factura("11111111-AAAA-4000-8000-000000000013"), Factura("11111111-AAAA-4000-8000-000000000011"), Factura("11111111-AAAA-4000-8000-000000000012")}
            oInfo.Año = 2030
            ' Each UUID has 36 characters, so Substring(34) keeps the last two, for example "13".
            oInfo.Folio = oInfo.uuid.Substring(34)
            Assert.True(oDal.Insert(oInfo) > 0)
        Next
        Dim oOtra As CLS_gMaestraInfo = Factura("11111111-AAAA-4000-8000-000000000014")
        oOtra.Año = 2030
        ' This invoice is in the same month and year but comes from suppliers; the listing below
        ' must leave it out.
        oOtra.Origen = "Proveedores"
        oDal.Insert(oOtra)
        ' A year of 2030 read back shows that the Insert overload without field names also writes
        ' Año.
        Assert.Equal(2030, oDal.GetEntityObjectsByUUID("11111111-AAAA-4000-8000-000000000012", oDal.FieldName).Año)

        ' The month is matched by its name, "Marzo", as Factura stores it.
        Dim lMes As List(Of CLS_gMaestraInfo) = oDal.GetEntityObjectsbyMesAño_MISATIX("Marzo", 2030, False, oDal.FieldName)
        ' Only the three client invoices come back, with folios in ascending order; the supplier
        ' invoice with folio 101 is not listed.
        Assert.Equal({"11", "12", "13"}, lMes.Select(Function(i) i.Folio).ToArray)
        Assert.Empty(oDal.GetEntityObjectsbyMesAño_MISATIX("Abril", 2030, False, oDal.FieldName))
    End Sub

    <Fact>
    Public Sub GetDTPagosByUUIDs_ReadsTheHeaderRowsOfTheListedUUIDs()
        Dim oDal As New CLS_gMaestraDAL
        For Each sUUID As String In {"22222222-AAAA-4000-8000-000000000001", "22222222-AAAA-4000-8000-000000000002", "22222222-AAAA-4000-8000-000000000003"}
            oDal.Insert(Factura(sUUID), oDal.FieldName)
        Next
        ' The UUIDs are passed as one SQL list of quoted literals; the second UUID is left out.
        Dim dt As DataTable = oDal.GetDTPagosByUUIDs("'22222222-AAAA-4000-8000-000000000001', '22222222-AAAA-4000-8000-000000000003'", oDal.FieldName)
        Assert.Equal(2, dt.Rows.Count)
        ' dt.Select("", "ID") sorts the rows by ID. Index 1 is the higher ID, which the test
        ' expects to belong to the UUID inserted last, 003.
        Assert.Equal(oDal.GetEntityObjectsByUUID("22222222-AAAA-4000-8000-000000000003", oDal.FieldName).ID, CInt(dt.Select("", "ID")(1)("ID")))
    End Sub

    <Fact>
    Public Sub GetReporteGetFacturasDuplicadas_CopiesAndMarksTheRowsInTheHeaderTable()
        Dim oDal As New CLS_gMaestraDAL
        ' The book VTA is registered with VTA_gMaestra as its header table; the script below
        ' targets that table.
        SqlHelper.ExecuteNonQuery("INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES ('VTA', 'VTA_gMaestra', 'ID')", oDal.ConnectionString)
        ' The method returns the SQL script as text instead of running it.
        Dim sScript As String = oDal.GetReporteGetFacturasDuplicadas(1, oDal.FieldName)
        ' Splitting on the INSERT prefix gives one more piece than there are matches, so the count
        ' minus one is 2 INSERT statements.
        Assert.Equal(2, sScript.Split({"INSERT INTO VTA_gMaestra (Folio,"}, StringSplitOptions.None).Length - 1)
        Assert.Contains("update VTA_gMaestra set origen='Duplicada'", sScript)
    End Sub

    ' The batch load's folios start at zero; each is shifted by the first folio its book gives, so the movement rows keep pointing at their master and voucher.
    <Fact>
    Public Sub InsertBooksG2_ShiftsEachFolioByTheBaseOfItsOwnBook()
        ' The master, voucher and receipt counters are each set to 1 before the tables are added.
        Dim oDal As New CLS_gMaestraDAL With {.BooksList = New List(Of CLS_gMaestraDAL.GuardataBooks), .IdMaestra = 1, .IdComprobante = 1, .IdRecibo = 1}
        ' Each book gets its own last folio (100, 200, 300), so the result shows which book's base
        ' each column took.
        For Each oLibro As String() In {New String() {"Maestra", "100"}, New String() {"gComprobante", "200"}, New String() {"tRecibo", "300"}}
            SqlHelper.ExecuteNonQuery("INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (@N, 'gMaestra', 'ID'); INSERT INTO eBook_Conf_Bloq (BookId, UltimoFolio, Bloqueado) SELECT Id, @F, 0 FROM eBooks WHERE Name = @N",
                                      oDal.ConnectionString, New SqlClient.SqlParameter("@N", oLibro(0)), New SqlClient.SqlParameter("@F", CInt(oLibro(1))))
        Next
        ' The first entry is the table name and the rest are its Integer columns. Maestra and
        ' Comprobante columns point at the master and at the voucher.
        For Each oTabla As String() In {New String() {"Maestra", "Folio"}, New String() {"gComprobante", "Folio"}, New String() {"tMovimientos", "Folio", "Maestra"},
                                        New String() {"tPagos", "Comprobante"}, New String() {"tRecibo", "Folio", "Comprobante"}, New String() {"tCadenas", "Folio"}}
            Dim dt As New DataTable(oTabla(0))
            For Each sColumna As String In oTabla.Skip(1)
                dt.Columns.Add(sColumna, GetType(Integer))
            Next
            ' One row with 0 in every column: the batch-local ids before any shift.
            dt.Rows.Add(oTabla.Skip(1).Select(Function(c) CObj(0)).ToArray)
            oDal.BooksList.Add(oDal.AddDTToProcessG(dt, oTabla(0)))
        Next
        oDal.InsertBooksG2()
        ' A helper that returns the first row of the listed table that has this name.
        Dim Fila = Function(sTabla As String) oDal.BooksList.Find(Function(x) x.TableName = sTabla).DataContent.Rows(0)
        ' Every column held 0. Maestra becomes 101 on base 100 and gComprobante becomes 201 on
        ' base 200. In tMovimientos, Folio follows the voucher base (201) and its Maestra column
        ' the master base (101). tPagos.Comprobante is 201. tRecibo.Folio takes base 300 (301) and
        ' its Comprobante 201.
        Assert.Equal({101, 201, 201, 101, 201, 301, 201}, {Fila("Maestra")("Folio"), Fila("gComprobante")("Folio"), Fila("tMovimientos")("Folio"), Fila("tMovimientos")("Maestra"),
                                                          Fila("tPagos")("Comprobante"), Fila("tRecibo")("Folio"), Fila("tRecibo")("Comprobante")}.Select(Function(o) CInt(o)).ToArray)
    End Sub
End Class

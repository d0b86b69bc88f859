Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>CLS_ComprobanteDAO: its column list, which every look-up of the invoice books selects, and issued invoices in the monthly eFact_Cfds_YYYYMM books.</summary>
Public Class CLS_ComprobanteDAOTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly oDb As SqlServerFixture

    Public Sub New(ByVal Db As SqlServerFixture)
        oDb = Db
    End Sub

    ' A monthly invoice book with every column the DAO writes, registered in the catalog.
    Private Sub CrearLibroDelMes(ByVal Nombre As String)
        ' Reads by reflection every public field whose name starts with C_FIELD_VALUE_.
        ' GetValue(Nothing) gives the column name each one holds, so the test table has exactly
        ' the columns the DAO writes.
        Dim sColumnas = GetType(CLS_ComprobanteDAO).GetFields().Where(Function(f) f.Name.StartsWith("C_FIELD_VALUE_")).Select(Function(f) "[" & CStr(f.GetValue(Nothing)) & "] NVARCHAR(MAX) NULL")
        oDb.Execute("CREATE TABLE " & Nombre & " (Id INT IDENTITY(1,1) PRIMARY KEY, " & String.Join(", ", sColumnas) & ")")
        oDb.Execute("INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (@N, @N, N'Id')", New SqlClient.SqlParameter("@N", Nombre))
    End Sub

    ' CLS_ComprobanteBAL.Save inserts an invoice and then updates it: both in the monthly book of its date.
    <Fact>
    Public Sub InsertThenUpdate_WriteTheSameInvoiceInTheBookOfItsMonth()
        ' The name ends in 203108 to match the August 2031 date of the invoice inserted below.
        CrearLibroDelMes("eFact_Cfds_203108")

        Dim oDao As New CLS_ComprobanteDAO
        ' The CFDXML value has text before the XML declaration on purpose.
        Dim oInfo As New CLS_ComprobanteInfo With {.CFDXML = "basura<?xml version=""1.0""?><cfdi/>", .InvoiceDate = New Date(2031, 8, 5), .ReceptorRfc = "CLI010101AAA", .Total = 116}
        ' Insert returns the new row's Id and also stores it in oInfo.Id.
        Dim iId As Integer = oDao.Insert(oInfo)
        Assert.Equal(iId, oInfo.Id)
        ' The row lands in the August book, and its CFDXML is stored from the XML declaration on,
        ' with the leading text dropped.
        Assert.Equal({"CLI010101AAA", "<?xml version=""1.0""?><cfdi/>"}, {CStr(oDb.Execute("SELECT ReceptorRfc FROM eFact_Cfds_203108 WHERE Id = " & iId)), CStr(oDb.Execute("SELECT CFDXML FROM eFact_Cfds_203108 WHERE Id = " & iId))})
        oInfo.Total = 232
        ' The update runs in the caller's transaction: rolled back, it leaves the row as it was.
        Using oTran As New CLS_SqlCommandWithTransaction(oDao.ConnectionString)
            ' Update returns the Id of the invoice it wrote.
            Assert.Equal(iId, oDao.Update(oInfo, oTran))
        End Using
        ' The first transaction was disposed without a commit, so the total is still the inserted
        ' 116.
        Assert.Equal(116D, CDec(oDb.Execute("SELECT Total FROM eFact_Cfds_203108 WHERE Id = " & iId)))
        Using oTran As New CLS_SqlCommandWithTransaction(oDao.ConnectionString)
            oDao.Update(oInfo, oTran)
            oTran.CommitTransaction()
        End Using
        ' Only after CommitTransaction does the new total of 232 reach the table.
        Assert.Equal(232D, CDec(oDb.Execute("SELECT Total FROM eFact_Cfds_203108 WHERE Id = " & iId)))
    End Sub

    <Fact>
    Public Sub GetComprobanteFieldList_IsOneCommaSeparatedList_ReceivedAddsTheSatColumns()
        Dim oDao As New CLS_ComprobanteDAO
        ' The list is split on commas and each entry trimmed, so spaces after the commas do not
        ' matter.
        Dim aCampos() As String = oDao.GetComprobanteFieldList(False).Split(","c).Select(Function(s) s.Trim).ToArray
        ' Each entry must be a bare column name, with no brackets, aliases or expressions.
        Assert.All(aCampos, Sub(s) Assert.Matches("^\w+$", s))
        ' The order is fixed: NUM_DOC first, PaidOn at index 37, MetodoPago at 38 and Verificado
        ' last.
        Assert.Equal({"NUM_DOC", "PaidOn", "MetodoPago", "Verificado"}, {aCampos.First, aCampos(37), aCampos(38), aCampos.Last})
        ' Passing True yields the same list plus three more columns.
        Assert.Equal(aCampos.Length + 3, oDao.GetComprobanteFieldList(True).Split(","c).Length)
    End Sub

    ' The caller's transaction carries the insert: a transaction that is not committed leaves no row.
    <Fact>
    Public Sub Insert_InACallersTransactionThatRollsBack_LeavesNoRow()
        CrearLibroDelMes("eFact_Cfds_203110")

        Dim oDao As New CLS_ComprobanteDAO
        Using oTran As New CLS_SqlCommandWithTransaction(oDao.ConnectionString)
            oDao.Insert(New CLS_ComprobanteInfo With {.CFDXML = "<cfdi/>", .InvoiceDate = New Date(2031, 10, 5)}, oTran)
        End Using
        ' The insert was never committed, so disposing the transaction leaves the October book
        ' without rows.
        Assert.Equal(0, CInt(oDb.Execute("SELECT COUNT(*) FROM eFact_Cfds_203110")))
    End Sub

    <Fact>
    Public Sub FindBy_OperationBookAndOperationTogether_FilterTheMonthsBook()
        oDb.Execute("CREATE TABLE Comprobante_2031_09 (Id INT IDENTITY(1,1) PRIMARY KEY, OperationBookId INT, OperationId INT)")
        oDb.Execute("INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'Comprobante_2031_09', N'Comprobante_2031_09', N'Id')")
        ' The one row belongs to operation book 5 and operation 8.
        oDb.Execute("INSERT INTO Comprobante_2031_09 (OperationBookId, OperationId) VALUES (5, 8)")
        ' The date picks the September book, and book 5 would match on its own, but operation 9
        ' does not; an empty result shows both filters apply together.
        Assert.Empty(New CLS_ComprobanteDAO().FindBy(New CLS_ComprobanteInfo With {.InvoiceDate = New Date(2031, 9, 1), .OperationBookId = 5, .OperationId = 9}))
    End Sub

    ' The issued-invoice books are listed in eFacturas by FullPath; Serie1 is the RFCEmpresa of the row's own folio.
    <Fact>
    Public Sub GetComprobantesEmitidosTable_ByClaveCliente_ReadsTheClientsInvoicesOfTheListedBooks()
        Dim sColumnas As String = "ACUSEXML,NOMBREARCHIVO,FOLIO,SERIE,FORMATO,EXPORTACION,FECHA,totalretenidos,totaltraslados,subtotal,Descuento,total,moneda,tipocambio,TIPOCOMPROBANTE,METODOPAGO,CONCEPTO,USUARIO,VALIDATE,SAP1,SAP2,SAP3,RFCEmpresa,EMPLEADO,NombreCliente,ImporteSAP,SATStatus,PeriodoFiscal," &
            "Cliente_RFC,Cliente_Calle,Cliente_NoInterior,Cliente_NoExterior,Cliente_Colonia,Cliente_Localidad,Cliente_Municipio,Cliente_Estado,Cliente_Pais,Cliente_CP,Cliente_CURP,Cliente_EMail,Otros,Mensaje,Pais_Global,MesAcumulado,AnioAcumulado,TotalImpuestosGlobal," &
            "Estab_Clave,Estab_Calle,Estab_NoInt,Estab_NoExt,Estab_Colonia,Estab_Localidad,Estab_Municipio,Estab_Estado,Estab_Pais,Estab_CP,Cliente_ClaveCliente"
        ' Every column of the listed book is created as nullable NVARCHAR(100).
        oDb.Execute("CREATE TABLE CFDIS203107 (Id INT IDENTITY(1,1) PRIMARY KEY, " & String.Join(", ", sColumnas.Split(","c).Select(Function(c) c & " NVARCHAR(100) NULL")) & ")")
        oDb.Execute("CREATE TABLE eFacturas (Id INT IDENTITY(1,1) PRIMARY KEY, FullPath NVARCHAR(200))")
        ' The book is found through its FullPath in eFacturas, not through the eBooks catalog.
        oDb.Execute("INSERT INTO eFacturas (FullPath) VALUES (N'CFDIS203107')")
        ' Client C1 has folio 7 under one company and folio 9 under another; the C2 row must not
        ' appear.
        oDb.Execute("INSERT INTO CFDIS203107 (FOLIO, RFCEmpresa, Cliente_ClaveCliente) VALUES (N'7', N'AAA010101AAA', N'C1'), (N'9', N'BBB010101BBB', N'C1'), (N'8', N'AAA010101AAA', N'C2')")
        Dim dt As DataTable = New CLS_ComprobanteDAO().GetComprobantesEmitidosTable_ByClaveCliente("C1")
        ' Folio 9, inserted last, is expected first, and Serie1 carries the RFCEmpresa of the same
        ' row.
        Assert.Equal({"9 BBB010101BBB", "7 AAA010101AAA"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r("FOLIO") & " " & r("Serie1")))
    End Sub

    ' The sales notes are the header table of the framework's "invoice" book; the filter is the WHERE condition.
    <Fact>
    Public Sub GetNotaVenta_ReadsTheRowsOfTheInvoiceBookThatMatchTheFilter()
        oDb.Execute("CREATE TABLE NotaVenta (Id INT IDENTITY(1,1) PRIMARY KEY, Folio INT)")
        ' The header table NotaVenta is reached through the catalog entry named invoice.
        oDb.Execute("INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'invoice', N'NotaVenta', N'Id')")
        oDb.Execute("INSERT INTO NotaVenta (Folio) VALUES (4), (5)")
        ' The filter text is used as the WHERE condition, so only folio 5 passes Folio > 4.
        Assert.Equal(5, CInt(Assert.Single(New CLS_ComprobanteDAO().GetNotaVenta("Folio > 4").Rows.Cast(Of DataRow))("Folio")))
    End Sub
End Class

Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>CLS_ComprobanteDAO: its column list, which every look-up of the invoice books selects, and issued invoices in the monthly eFact_Cfds_YYYYMM books.</summary>
Public Class CLS_ComprobanteDAOTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly oDb As SqlServerFixture

    Public Sub New(ByVal Db As SqlServerFixture)
        oDb = Db
    End Sub

    <Fact>
    Public Sub Insert_WritesTheInvoiceIntoTheBookOfItsMonth()
        Const sColumnas As String = "CertificateSerialNumber CFDXML DigitalSeal FolioApprovalNumber FolioNumber FolioApprovalYear FolioSeries OriginalString Version Email InvoiceDate " &
            "OperationType SerieId OperationBookId OperationId ReceptorRfc ReceptorName ReceptorResponse SubTotal Descuento TasaIVA Iva IvaRetenido IsrRetenido Total IsCancelled IsSent " &
            "NumeroControl NumeroOrden NumeroRemision Pedimento FechaPedimento Aduana IsPaid IsProgramado UUID FechaTimbrado EmisorClave EmisorRFC EmisorName Moneda Paridad ClaveCliente " &
            "Departamento IsInGuardata IsValid IsCancelledInGuardata PSECFDI EstatusRelacion Sucursal TotalEnLetras CertificadoSAT TimbreDigital LugarExpedicion EstadoPagado " &
            "EstatusCancelacion PSECFDICAN FolioCancelacion IDCliente AgrupacionId"
        oDb.Execute("CREATE TABLE eFact_Cfds_203108 (Id INT IDENTITY(1,1) PRIMARY KEY, " & String.Join(", ", sColumnas.Split(" "c).Select(Function(c) c & " NVARCHAR(MAX) NULL")) & ")")
        oDb.Execute("INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'eFact_Cfds_203108', N'eFact_Cfds_203108', N'Id')")

        Dim oInfo As New CLS_ComprobanteInfo With {.CFDXML = "basura<?xml version=""1.0""?><cfdi/>", .InvoiceDate = New Date(2031, 8, 5), .ReceptorRfc = "CLI010101AAA"}
        Dim iId As Integer = New CLS_ComprobanteDAO().Insert(oInfo)
        Assert.Equal(iId, oInfo.Id)
        Assert.Equal({"CLI010101AAA", "<?xml version=""1.0""?><cfdi/>"}, {CStr(oDb.Execute("SELECT ReceptorRfc FROM eFact_Cfds_203108 WHERE Id = " & iId)), CStr(oDb.Execute("SELECT CFDXML FROM eFact_Cfds_203108 WHERE Id = " & iId))})
    End Sub

    <Fact>
    Public Sub GetComprobanteFieldList_IsOneCommaSeparatedList_ReceivedAddsTheSatColumns()
        Dim oDao As New CLS_ComprobanteDAO
        Dim aCampos() As String = oDao.GetComprobanteFieldList(False).Split(","c).Select(Function(s) s.Trim).ToArray
        Assert.All(aCampos, Sub(s) Assert.Matches("^\w+$", s))
        Assert.Equal({"NUM_DOC", "PaidOn", "MetodoPago", "Verificado"}, {aCampos.First, aCampos(37), aCampos(38), aCampos.Last})
        Assert.Equal(aCampos.Length + 3, oDao.GetComprobanteFieldList(True).Split(","c).Length)
    End Sub
End Class

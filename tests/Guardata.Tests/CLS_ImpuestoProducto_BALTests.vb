Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

''' <summary>The taxes of each stored line of a comprobante, read from its CFDI 3.3 and kept in the gImpuestoProducto book.</summary>
Public Class CLS_ImpuestoProducto_BALTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' The fixture is kept so the test can run raw SQL to build the comprobante and its lines.
    ''' </summary>
    Private ReadOnly oDb As SqlServerFixture

    Public Sub New(ByVal Db As SqlServerFixture)
        oDb = Db
    End Sub

    <Fact>
    Public Sub GetImpuestos_TiesEachConceptsTaxesToItsStoredLine_SaveListKeepsThem()
        ' A new header row; SCOPE_IDENTITY gives the comprobante Id that the lines hang from and
        ' that GetImpuestos receives.
        Dim iComp As Integer = CInt(oDb.Execute("INSERT INTO gComprobanteENC (Serie) VALUES ('IP'); SELECT CAST(SCOPE_IDENTITY() AS INT)"))
        ' Each call inserts a line with the same product key and identification, differing only in
        ' its description, and returns the new line's Id.
        Dim Linea = Function(sDesc As String) CInt(oDb.Execute("INSERT INTO gComprobanteDET (ComprobanteId, ClaveProdServ, NoIdentificacion, Descripcion) VALUES (@C, '01010101', 'P1', @D); SELECT CAST(SCOPE_IDENTITY() AS INT)",
                                                               New SqlParameter("@C", iComp), New SqlParameter("@D", sDesc)))
        ' Three lines are stored, but only "Pieza" carries taxes in the XML, so only its Id may
        ' appear in the result.
        Linea("Otra")
        Linea("Exenta")
        Dim iLinea As Integer = Linea("Pieza")
        ' The XML's concepts match stored lines by key, identification and description; "Exenta"
        ' has a line but no taxes, and "Sin renglon" has no stored line at all.
        Dim sXml As String = "<cfdi:Comprobante xmlns:cfdi=""http://www.sat.gob.mx/cfd/3"" Version=""3.3""><cfdi:Conceptos>" &
            "<cfdi:Concepto ClaveProdServ=""01010101"" NoIdentificacion=""P1"" Descripcion=""Pieza""><cfdi:Impuestos>" &
            "<cfdi:Traslados><cfdi:Traslado Base=""1000"" Impuesto=""002"" TipoFactor=""Tasa"" TasaOCuota=""0.16"" Importe=""160""/></cfdi:Traslados>" &
            "<cfdi:Retenciones><cfdi:Retencion Base=""1000"" Impuesto=""001"" TipoFactor=""Tasa"" TasaOCuota=""0.10"" Importe=""100""/></cfdi:Retenciones>" &
            "</cfdi:Impuestos></cfdi:Concepto>" &
            "<cfdi:Concepto ClaveProdServ=""01010101"" NoIdentificacion=""P1"" Descripcion=""Exenta""/>" &
            "<cfdi:Concepto ClaveProdServ=""01010101"" NoIdentificacion=""P1"" Descripcion=""Sin renglon""/></cfdi:Conceptos></cfdi:Comprobante>"

        Dim oBal As New CLS_ImpuestoProducto_BAL
        Dim oImpuestos = oBal.GetImpuestos(iComp, sXml)
        ' Withheld taxes before transferred ones; the tax-free concept and the one with no stored line add nothing.
        Assert.Equal({iLinea & "|Retención|001|100", iLinea & "|Traslado|002|160"},
                     oImpuestos.Select(Function(i) String.Join("|", i.IdDetalle, i.Tipo, i.Impuesto, i.Importe)))

        ' SaveList writes each tax as a row of gImpuestoProducto tied to its line through
        ' IdDetalle.
        oBal.SaveList(oImpuestos)
        ' Rows are read back for the "Pieza" line ordered by Num_Doc, which puts the withholding
        ' first, as GetImpuestos returned it.
        Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT Tipo, TipoFactor, TasaOCuota, Base FROM gImpuestoProducto WHERE IdDetalle = @L ORDER BY Num_Doc",
                                                         CONFIG.SystemConnectionString, New SqlParameter("@L", iLinea))
        ' The rate and base columns come back with six decimals, so 0.10 reads as 0.100000 and
        ' 1000 as 1000.000000.
        Assert.Equal({"Retención|Tasa|0.100000|1000.000000", "Traslado|Tasa|0.160000|1000.000000"}, dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
    End Sub
End Class

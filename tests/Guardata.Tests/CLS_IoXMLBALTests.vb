Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports CLS_CompaniaInfo = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo

''' <summary>Reading an imported CFDI 3.3 file through CLS_IoXMLBAL, and saving it into gMaestra and its books.</summary>
Public Class CLS_IoXMLBALTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly m_File As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")

    Public Sub New(ByVal Db As SqlServerFixture)
        ' No XML declaration: ReadTextFile turns every "<?" into a line feed, which leaves the
        ' declaration's text in front of the root.
        IO.File.WriteAllText(m_File,
            "<cfdi:Comprobante xmlns:cfdi=""http://www.sat.gob.mx/cfd/3"" xmlns:tfd=""http://www.sat.gob.mx/TimbreFiscalDigital"" Version=""3.3"" Serie=""A"" Folio=""15"" " &
            "Fecha=""2021-03-04T10:20:30"" FormaPago=""03"" SubTotal=""1000.00"" Moneda=""MXN"" Total=""1190.00"" TipoDeComprobante=""I"" MetodoPago=""PUE"" LugarExpedicion=""64000"">" &
            "<cfdi:CfdiRelacionados TipoRelacion=""04""><cfdi:CfdiRelacionado UUID=""11111111-2222-3333-4444-555555555555""/></cfdi:CfdiRelacionados>" &
            "<cfdi:Emisor Rfc=""EMI010101AAA"" Nombre=""Emisora SA"" RegimenFiscal=""601""/>" &
            "<cfdi:Receptor Rfc=""REC020202BBB"" Nombre=""Receptora SA"" UsoCFDI=""G03""/>" &
            "<cfdi:Conceptos><cfdi:Concepto ClaveProdServ=""01010101"" Cantidad=""2"" ClaveUnidad=""H87"" Descripcion=""Pieza"" ValorUnitario=""500.00"" Importe=""1000.00"">" &
            "<cfdi:Impuestos><cfdi:Traslados><cfdi:Traslado Base=""1000.00"" Impuesto=""002"" TipoFactor=""Tasa"" TasaOCuota=""0.160000"" Importe=""160.00""/></cfdi:Traslados></cfdi:Impuestos>" &
            "</cfdi:Concepto></cfdi:Conceptos>" &
            "<cfdi:Impuestos TotalImpuestosTrasladados=""190.00""><cfdi:Traslados>" &
            "<cfdi:Traslado Impuesto=""002"" TipoFactor=""Tasa"" TasaOCuota=""0.160000"" Importe=""160.00""/>" &
            "<cfdi:Traslado Impuesto=""003"" TipoFactor=""Tasa"" TasaOCuota=""0.030000"" Importe=""30.00""/>" &
            "</cfdi:Traslados></cfdi:Impuestos>" &
            "<cfdi:Complemento><tfd:TimbreFiscalDigital Version=""1.1"" UUID=""AB12CD34-0000-4000-8000-00000000ABCD"" FechaTimbrado=""2021-03-04T10:25:00"" " &
            "RfcProvCertif=""SAT970701NN3"" SelloCFD=""SELLOCFD"" NoCertificadoSAT=""00001000000400000000"" SelloSAT=""SELLOSAT""/></cfdi:Complemento>" &
            "</cfdi:Comprobante>")
    End Sub

    <Fact>
    Public Sub ReadsCfdi33_UuidRfcsTotalsAndTransfers()
        Dim oInfo As CLS_gComprobanteInfo = CLS_IoXMLBAL.CreategComprobanteObject3_3(Nothing, m_File, 7)
        Assert.Equal({"AB12CD34-0000-4000-8000-00000000ABCD", "EMI010101AAA", "REC020202BBB", "00001000000400000000", "11111111-2222-3333-4444-555555555555"},
                     {oInfo.UUID, oInfo.EmisorRFC, oInfo.ReceptorRFC, oInfo.NoCertificadoSAT, oInfo.CfdiRelacionadoUUID})
        ' Only the IVA transfer (002) is summed, not the IEPS one.
        Assert.Equal({1000.0, 1190.0, 160.0}, {oInfo.Subtotal, oInfo.Total, oInfo.Iva})

        Dim oTraslados As List(Of CLS_gTrasladosInfo) = CLS_IoXMLBAL.ImpuestosTrasladosComprobante3_3(Nothing, m_File, 7)
        Assert.Equal({"IVA|002|160|0.160000", "IEPS|003|30|0.030000"},
                     oTraslados.Select(Function(t) String.Join("|", t.impuesto, t.Clave_Impuesto, t.importe, t.tasa)))
        Assert.All(oTraslados, Sub(t) Assert.Equal(7, t.IdComprobante))
    End Sub

    <Fact>
    Public Sub Origen_EmitidoBeforeRecibido_ByTheUserCompaniesRfc()
        Dim oBal As New CLS_IoXMLBAL With {.FacturakInfo = New CLS_CompaniaInfo With {.Rfc = "OTR030303CCC"}}
        oBal.CompanyList = New List(Of CLS_CompConInfo) From {New CLS_CompConInfo With {.RFC = "REC020202BBB"}}
        Assert.Equal("Ingreso", oBal.GetComprobanteOrigen3_3(m_File))
        oBal.CompanyList.Add(New CLS_CompConInfo With {.RFC = "EMI010101AAA"})
        Assert.Equal("Venta", oBal.GetComprobanteOrigen3_3(m_File))
        oBal.CompanyList.Clear()
        Assert.Contains("no es emitido o recibido", Assert.Throws(Of Exception)(Function() oBal.GetComprobanteOrigen3_3(m_File)).Message)
    End Sub

    ' An ordinary invoice: no related CFDIs and no header Impuestos node (a concept without taxes).
    <Fact>
    Public Sub ReadsCfdi33_WithoutCfdiRelacionadosNorHeaderImpuestos()
        Dim sXml As String = IO.File.ReadAllText(m_File)
        sXml = sXml.Remove(sXml.IndexOf("<cfdi:CfdiRelacionados"), sXml.IndexOf("<cfdi:Emisor") - sXml.IndexOf("<cfdi:CfdiRelacionados"))
        sXml = sXml.Remove(sXml.IndexOf("<cfdi:Impuestos"), sXml.IndexOf("</cfdi:Concepto>") - sXml.IndexOf("<cfdi:Impuestos"))
        IO.File.WriteAllText(m_File, sXml.Remove(sXml.IndexOf("<cfdi:Impuestos"), sXml.IndexOf("<cfdi:Complemento>") - sXml.IndexOf("<cfdi:Impuestos")))

        Dim oInfo As CLS_gComprobanteInfo = CLS_IoXMLBAL.CreategComprobanteObject3_3(Nothing, m_File, 8)
        Assert.Equal({"AB12CD34-0000-4000-8000-00000000ABCD", "", "0"}, {oInfo.UUID, oInfo.CfdiRelacionadoUUID & oInfo.CfdiRelacionadoTipoRelacion, CStr(oInfo.Iva)})
        Assert.Empty(CLS_IoXMLBAL.ImpuestosTrasladosComprobante3_3(Nothing, m_File, 8))
        Assert.Empty(CLS_IoXMLBAL.ImpuestosRetencionesComprobante(m_File, 8, "3.3"))
    End Sub

    ' The withheld taxes as the import reads them (StartImportation: ImpuestosRetencionesComprobante(row, Id, "3.3")).
    <Fact>
    Public Sub RetencionesCfdi33_NoneGivesEmpty_EachNamedByItsKey()
        Assert.Empty(CLS_IoXMLBAL.ImpuestosRetencionesComprobante(m_File, 7, "3.3"))
        IO.File.WriteAllText(m_File, IO.File.ReadAllText(m_File).Replace("<cfdi:Impuestos TotalImpuestosTrasladados=""190.00"">",
            "<cfdi:Impuestos TotalImpuestosRetenidos=""260.00"" TotalImpuestosTrasladados=""190.00""><cfdi:Retenciones><cfdi:Retencion Impuesto=""001"" Importe=""100.00""/>" &
            "<cfdi:Retencion Impuesto=""002"" Importe=""160.00""/></cfdi:Retenciones>"))
        Assert.Equal({"7|001|ISR|100", "7|002|IVA|160"},
                     CLS_IoXMLBAL.ImpuestosRetencionesComprobante(m_File, 7, "3.3").Select(Function(t) String.Join("|", t.IdComprobante, t.Clave_Impuesto, t.impuesto, t.importe)))
    End Sub

    ' The import's saving steps as the program joins them (StartImportation, Save_Pago): the gMaestra record from the
    ' import row (CreategMaestraObject) and the comprobante with its lines in one transaction, then the transferred taxes.
    <Fact>
    Public Sub ImportsCfdi33_IntoGMaestraAndItsBooks()
        Dim sConn As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        ' The import row as GetXmlFileInfo fills it (that step reaches the hidden strings of GetComercioExterior).
        Dim oRow As DataRow = New CLS_IoXMLBAL().GetTableSchema().NewRow()
        For Each sPar In {"Folio|15", "fecha_timbrado|2021-03-04T10:25:00", "FechaFacturacion|2021-03-04T10:20:30", "iva|160", "origen|Ingreso", "razon_social_emisor|Emisora SA",
                          "razon_social_receptor|Receptora SA", "rfc_emisor|EMI010101AAA", "rfc_receptor|REC020202BBB", "serie|A", "subtotal|1000", "total|1190",
                          "uuid|AB12CD34-0000-4000-8000-00000000ABCD", "version|3.3", "tipo_comprobante|I", "fiscal_year|2021", "fiscal_period_s|Marzo", "moneda|MXN",
                          "tipo_de_cambio|1", "FormaDePago|03", "MetodoDePago|PUE", "Cancelado|False"}
            oRow(sPar.Split("|"c)(0)) = sPar.Split("|"c)(1)
        Next
        oRow("xml") = IO.File.ReadAllText(m_File)

        Dim oMaestra As CLS_gMaestraInfo = CLS_IoXMLBAL.CreategMaestraObject(oRow)
        Using oTran As New CLS_SqlCommandWithTransaction(sConn)
            oMaestra.ID = New CLS_gMaestraBAL().Save(oMaestra, Nothing, oTran)
            Call New CLS_gComprobanteBAL().Save(CLS_IoXMLBAL.CreategComprobanteObject3_3(Nothing, m_File, oMaestra.ID), oTran)
            oTran.CommitTransaction()
        End Using
        For Each oTraslado In CLS_IoXMLBAL.ImpuestosTrasladosComprobante3_3(Nothing, m_File, oMaestra.ID)
            Call New CLS_gTrasladosBAL().Save(oTraslado, sConn)
        Next

        Dim Leer = Function(sSql As String) SqlHelper.ExecuteDatatable(sSql, sConn, New SqlClient.SqlParameter("@Id", oMaestra.ID)).Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) v.ToString())))
        Assert.Equal({"AB12CD34-0000-4000-8000-00000000ABCD|EMI010101AAA|REC020202BBB|INGRESO|1190.000000|160.000000"},
                     Leer("SELECT uuid, RFCEmisor, RFCReceptor, TipoComprobante, Total, Iva FROM gMaestra WHERE ID = @Id"))
        Assert.Equal({"AB12CD34-0000-4000-8000-00000000ABCD|Pieza|2.000000|1000.000000"},
                     Leer("SELECT c.UUID, d.Descripcion, d.Cantidad, d.Importe FROM gComprobanteENC c JOIN gComprobanteDET d ON d.ComprobanteId = c.Id WHERE c.IdgMaestra = @Id"))
        Assert.Equal({"002|160.000000", "003|30.000000"}, Leer("SELECT Clave_Impuesto, importe FROM gTraslados WHERE IdComprobante = @Id ORDER BY Id"))
    End Sub
End Class

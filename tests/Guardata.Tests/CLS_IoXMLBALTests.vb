Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports CLS_CompaniaInfo = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo

''' <summary>Reading an imported CFDI 3.3 file through CLS_IoXMLBAL, and saving it into gMaestra and its books.</summary>
Public Class CLS_IoXMLBALTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test writes and may rewrite its own
    ''' GUID-named file without touching another test's.
    ''' </summary>
    Private ReadOnly m_File As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")

    Public Sub New(ByVal Db As SqlServerFixture)
        ' Writes a CFDI 3.3 with one concept that carries an IVA transfer and an ISR withholding,
        ' a header with IVA 160 and IEPS 30 transfers, one related CFDI, and a stamp that holds
        ' the UUID and the SAT certificate.
        IO.File.WriteAllText(m_File,
            "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf & "<cfdi:Comprobante xmlns:cfdi=""http://www.sat.gob.mx/cfd/3"" xmlns:tfd=""http://www.sat.gob.mx/TimbreFiscalDigital"" Version=""3.3"" Serie=""A"" Folio=""15"" " &
            "Fecha=""2021-03-04T10:20:30"" FormaPago=""03"" SubTotal=""1000.00"" Moneda=""MXN"" Total=""1190.00"" TipoDeComprobante=""I"" MetodoPago=""PUE"" LugarExpedicion=""64000"">" &
            "<cfdi:CfdiRelacionados TipoRelacion=""04""><cfdi:CfdiRelacionado UUID=""11111111-2222-3333-4444-555555555555""/></cfdi:CfdiRelacionados>" &
            "<cfdi:Emisor Rfc=""EMI010101AAA"" Nombre=""Emisora SA"" RegimenFiscal=""601""/>" &
            "<cfdi:Receptor Rfc=""REC020202BBB"" Nombre=""Receptora SA"" UsoCFDI=""G03""/>" &
            "<cfdi:Conceptos><cfdi:Concepto ClaveProdServ=""01010101"" Cantidad=""2"" ClaveUnidad=""H87"" Descripcion=""Pieza"" ValorUnitario=""500.00"" Importe=""1000.00"">" &
            "<cfdi:Impuestos><cfdi:Traslados><cfdi:Traslado Base=""1000.00"" Impuesto=""002"" TipoFactor=""Tasa"" TasaOCuota=""0.160000"" Importe=""160.00""/></cfdi:Traslados>" &
            "<cfdi:Retenciones><cfdi:Retencion Base=""1000.00"" Impuesto=""001"" TipoFactor=""Tasa"" TasaOCuota=""0.100000"" Importe=""100.00""/></cfdi:Retenciones></cfdi:Impuestos>" &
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
        ' As the import reads a file, by its version ("3.3" and "4.0" go to the CFDI 3.3 reader).
        Dim oInfo As CLS_gComprobanteInfo = CLS_IoXMLBAL.CreategComprobanteObject(m_File, 7, "3.3")
        ' The UUID and the certificate come from the stamp, and the related UUID from
        ' CfdiRelacionados.
        Assert.Equal({"AB12CD34-0000-4000-8000-00000000ABCD", "EMI010101AAA", "REC020202BBB", "00001000000400000000", "11111111-2222-3333-4444-555555555555"},
                     {oInfo.UUID, oInfo.EmisorRFC, oInfo.ReceptorRFC, oInfo.NoCertificadoSAT, oInfo.CfdiRelacionadoUUID})
        ' Only the IVA transfer (002) is summed, not the IEPS one.
        Assert.Equal({1000.0, 1190.0, 160.0}, {oInfo.Subtotal, oInfo.Total, oInfo.Iva})
        ' The line's own taxes, from the tables ReadXml makes of its Impuestos node.
        Dim oLinea As CLS_gComprobanteDetalleInfo = Assert.Single(oInfo.Detalle)
        ' The line keeps the XML's text form, with two decimals for amounts and six for the rate;
        ' Tras_Iva holds the transfer importe 160.00, while Ret_TasaoCuota holds the withholding
        ' rate.
        Assert.Equal({"002|1000.00|160.00|160.00", "001|1000.00|100.00|0.100000"}, {String.Join("|", oLinea.Tras_Impuesto, oLinea.Tras_Base, oLinea.Tras_Importe, oLinea.Tras_Iva),
                     String.Join("|", oLinea.Ret_Impuesto, oLinea.Ret_Base, oLinea.Ret_Importe, oLinea.Ret_TasaoCuota)})
        ' Impuesto lists both of the line's taxes, the transfer before the withholding.
        Assert.Equal({"002|160.00", "001|100.00"}, oLinea.Impuesto.Select(Function(i) i.Impuesto & "|" & i.Importe))

        ' These are the header transfers, not the line's own: IVA 002 and IEPS 003 are both listed
        ' and named by their code.
        Dim oTraslados As List(Of CLS_gTrasladosInfo) = CLS_IoXMLBAL.ImpuestosTrasladosComprobante(m_File, 7, "3.3")
        ' The importe loses its trailing zeros (160.00 becomes 160), while the rate keeps the XML
        ' text 0.160000.
        Assert.Equal({"IVA|002|160|0.160000", "IEPS|003|30|0.030000"},
                     oTraslados.Select(Function(t) String.Join("|", t.impuesto, t.Clave_Impuesto, t.importe, t.tasa)))
        ' Every transfer carries the comprobante Id passed in, here 7.
        Assert.All(oTraslados, Sub(t) Assert.Equal(7, t.IdComprobante))
    End Sub

    ' The CFDI 3.2 and CFD 2.2 readers as the import reaches them, by the file's version.
    <Fact>
    Public Sub ReadsCfdi32AndCfd22_StampAndLines()
        ' Writes an older-style file with lower-case attribute names under the given default
        ' namespace and version, with an optional stamp complement, and returns its path.
        Dim Archivo = Function(sNs As String, sVersion As String, sComplemento As String) As String
                          Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
                          IO.File.WriteAllText(sFile, String.Format("<?xml version=""1.0"" encoding=""UTF-8""?><Comprobante xmlns=""{0}"" version=""{1}"" serie=""B"" folio=""9"" " &
                              "fecha=""2012-05-06T07:08:09"" formaDePago=""UNA EXHIBICION"" subTotal=""100.00"" total=""116.00"" tipoDeComprobante=""ingreso"" metodoDePago=""efectivo"">" &
                              "<Emisor rfc=""EMI010101AAA"" nombre=""Emisora SA""><DomicilioFiscal calle=""Uno"" pais=""Mexico""/></Emisor>" &
                              "<Receptor rfc=""REC020202BBB"" nombre=""Receptora SA""><Domicilio calle=""Dos"" pais=""Mexico""/></Receptor>" &
                              "<Conceptos><Concepto cantidad=""1"" unidad=""pieza"" descripcion=""Pieza"" valorUnitario=""100.00"" importe=""100.00""/></Conceptos>" &
                              "<Impuestos><Traslados><Traslado impuesto=""IVA"" tasa=""16.00"" importe=""16.00""/></Traslados></Impuestos>{2}</Comprobante>", sNs, sVersion, sComplemento))
                          Return sFile
                      End Function
        ' Version 3.2 uses the cfd/3 namespace with a version 1.0 stamp in its own tfd namespace.
        Dim s32 As String = Archivo("http://www.sat.gob.mx/cfd/3", "3.2",
            "<Complemento><tfd:TimbreFiscalDigital xmlns:tfd=""http://www.sat.gob.mx/TimbreFiscalDigital"" version=""1.0"" UUID=""CD34AB12-0000-4000-8000-00000000ABCD"" " &
            "FechaTimbrado=""2012-05-06T07:10:00"" selloCFD=""SELLOCFD"" noCertificadoSAT=""00001000000100000000"" selloSAT=""SELLOSAT""/></Complemento>")
        Dim o32 As CLS_gComprobanteInfo = CLS_IoXMLBAL.CreategComprobanteObject(s32, 7, "3.2")
        ' The 3.2 transfer is named by its text "IVA", and its importe 16.00 comes back as 16.
        Assert.Equal("IVA|16", String.Join("|", Assert.Single(CLS_IoXMLBAL.ImpuestosTrasladosComprobante(s32, 7, "3.2")).impuesto, CLS_IoXMLBAL.ImpuestosTrasladosComprobante(s32, 7, "3.2")(0).importe))
        Assert.Equal({"CD34AB12-0000-4000-8000-00000000ABCD", "00001000000100000000", "EMI010101AAA", "Pieza"}, {o32.UUID, o32.NoCertificadoSAT, o32.EmisorRFC, Assert.Single(o32.Detalle).Descripcion})
        ' FechaTimbrado is the stamp's time, 07:10, not the invoice date of 07:08:09.
        Assert.Equal(New Date(2012, 5, 6, 7, 10, 0), o32.FechaTimbrado)
        ' Version 2.2 uses the cfd/2 namespace and has no stamp, yet its receptor and lines are
        ' still read; the line Importe 100.00 prints as "100".
        Dim o22 As CLS_gComprobanteInfo = CLS_IoXMLBAL.CreategComprobanteObject(Archivo("http://www.sat.gob.mx/cfd/2", "2.2", ""), 7, "2.2")
        Assert.Equal({"REC020202BBB", "Pieza", "100"}, {o22.ReceptorRFC, Assert.Single(o22.Detalle).Descripcion, o22.Detalle(0).Importe.ToString()})
    End Sub

    ' GetUUID renames the cfdi prefix before it parses the file (the bulk imports skip a file without UUID).
    <Fact>
    Public Sub GetUUID_OfACfdiFile()
        ' The UUID comes from the stamp in the Complemento.
        Assert.Equal("AB12CD34-0000-4000-8000-00000000ABCD", New CLS_IoXMLBAL().GetUUID(m_File))
    End Sub

    <Fact>
    Public Sub Origen_EmitidoBeforeRecibido_ByTheUserCompaniesRfc()
        ' The company's own RFC matches neither party, so only CompanyList decides the origin.
        Dim oBal As New CLS_IoXMLBAL With {.FacturakInfo = New CLS_CompaniaInfo With {.Rfc = "OTR030303CCC"}}
        oBal.CompanyList = New List(Of CLS_CompConInfo) From {New CLS_CompConInfo With {.RFC = "REC020202BBB"}}
        ' Only the receptor's RFC is in the list, so the invoice counts as received, "Ingreso".
        Assert.Equal("Ingreso", oBal.GetComprobanteOrigen3_3(m_File))
        oBal.CompanyList.Add(New CLS_CompConInfo With {.RFC = "EMI010101AAA"})
        ' With both RFCs listed the emisor match wins, giving "Venta".
        Assert.Equal("Venta", oBal.GetComprobanteOrigen3_3(m_File))
        oBal.CompanyList.Clear()
        ' With neither RFC listed, the call throws instead of guessing.
        Assert.Contains("no es emitido o recibido", Assert.Throws(Of Exception)(Function() oBal.GetComprobanteOrigen3_3(m_File)).Message)
    End Sub

    ' An ordinary invoice: no related CFDIs and no header Impuestos node (a concept without taxes).
    <Fact>
    Public Sub ReadsCfdi33_WithoutCfdiRelacionadosNorHeaderImpuestos()
        Dim sXml As String = IO.File.ReadAllText(m_File)
        ' Cuts the CfdiRelacionados block, from its start up to where Emisor begins.
        sXml = sXml.Remove(sXml.IndexOf("<cfdi:CfdiRelacionados"), sXml.IndexOf("<cfdi:Emisor") - sXml.IndexOf("<cfdi:CfdiRelacionados"))
        ' The first cfdi:Impuestos is now the concept's own; this cuts it up to the concept's
        ' closing tag.
        sXml = sXml.Remove(sXml.IndexOf("<cfdi:Impuestos"), sXml.IndexOf("</cfdi:Concepto>") - sXml.IndexOf("<cfdi:Impuestos"))
        ' The next cfdi:Impuestos is the header's; cutting it up to the Complemento leaves a file
        ' with no tax nodes at all.
        IO.File.WriteAllText(m_File, sXml.Remove(sXml.IndexOf("<cfdi:Impuestos"), sXml.IndexOf("<cfdi:Complemento>") - sXml.IndexOf("<cfdi:Impuestos")))

        ' The 3_3 readers take Nothing as their first argument and read the file by its path.
        Dim oInfo As CLS_gComprobanteInfo = CLS_IoXMLBAL.CreategComprobanteObject3_3(Nothing, m_File, 8)
        ' The related UUID and its relation type are both empty strings, and Iva is 0.
        Assert.Equal({"AB12CD34-0000-4000-8000-00000000ABCD", "", "0"}, {oInfo.UUID, oInfo.CfdiRelacionadoUUID & oInfo.CfdiRelacionadoTipoRelacion, CStr(oInfo.Iva)})
        Assert.Empty(CLS_IoXMLBAL.ImpuestosTrasladosComprobante3_3(Nothing, m_File, 8))
        Assert.Empty(CLS_IoXMLBAL.ImpuestosRetencionesComprobante(m_File, 8, "3.3"))
    End Sub

    ' The withheld taxes as the import reads them (StartImportation: ImpuestosRetencionesComprobante(row, Id, "3.3")), and the local ones.
    <Fact>
    Public Sub RetencionesCfdi33_NoneGivesEmpty_EachNamedByItsKey()
        ' The file as written has a withholding only inside the concept and none in the header, so
        ' the list is empty.
        Assert.Empty(CLS_IoXMLBAL.ImpuestosRetencionesComprobante(m_File, 7, "3.3"))
        ' Adds header withholdings before the transfers: ISR 001 for 100.00 and IVA 002 for
        ' 160.00.
        IO.File.WriteAllText(m_File, IO.File.ReadAllText(m_File).Replace("<cfdi:Impuestos TotalImpuestosTrasladados=""190.00"">",
            "<cfdi:Impuestos TotalImpuestosRetenidos=""260.00"" TotalImpuestosTrasladados=""190.00""><cfdi:Retenciones><cfdi:Retencion Impuesto=""001"" Importe=""100.00""/>" &
            "<cfdi:Retencion Impuesto=""002"" Importe=""160.00""/></cfdi:Retenciones>"))
        ' Each withholding is named by its key, 001 as ISR and 002 as IVA, and its importe loses
        ' its trailing zeros.
        Assert.Equal({"7|001|ISR|100", "7|002|IVA|160"},
                     CLS_IoXMLBAL.ImpuestosRetencionesComprobante(m_File, 7, "3.3").Select(Function(t) String.Join("|", t.IdComprobante, t.Clave_Impuesto, t.impuesto, t.importe)))
        ' A local withholding (implocal complement) of the hotel tax.
        IO.File.WriteAllText(m_File, IO.File.ReadAllText(m_File).Replace("</cfdi:Complemento>", "<implocal:ImpuestosLocales xmlns:implocal=""http://www.sat.gob.mx/implocal"" " &
            "version=""1.0"" TotaldeRetenciones=""30.00"" TotaldeTraslados=""0.00""><implocal:RetencionesLocales ImpLocRetenido=""ISH"" TasadeRetencion=""3.00"" ImporteRetencion=""30.00""/>" &
            "</implocal:ImpuestosLocales></cfdi:Complemento>"))
        ' LoadFromFile parses the whole file, and the local withholding keeps its importe as the
        ' text "30.00".
        Assert.Equal({"7|ISH|30.00"}, New CLS_IoXMLBAL().GetRetencionesLocales33(7, cfdv3_3.Comprobante.LoadFromFile(m_File)).Select(Function(t) String.Join("|", t.IdComprobante, t.impuesto, t.importe)))
    End Sub

    ' The import's saving steps as the program joins them (StartImportation, Save_Pago): the gMaestra record from the
    ' import row (CreategMaestraObject) and the comprobante with its lines in one transaction, then the transferred taxes.
    <Fact>
    Public Sub ImportsCfdi33_IntoGMaestraAndItsBooks()
        ' The connection comes from CONFIG, which the fixture loads.
        Dim sConn As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        ' The import row as GetXmlFileInfo fills it (that step reaches the hidden strings of GetComercioExterior).
        Dim oRow As DataRow = New CLS_IoXMLBAL().GetTableSchema().NewRow()
        ' Each "column|value" pair is split on the pipe and written into the import row as text.
        For Each sPar In {"Folio|15", "FechaTimbrado|2021-03-04T10:25:00", "FechaFacturacion|2021-03-04T10:20:30", "iva|160", "origen|Ingreso", "razon_social_emisor|Emisora SA",
                          "razon_social_receptor|Receptora SA", "rfc_emisor|EMI010101AAA", "rfc_receptor|REC020202BBB", "serie|A", "subtotal|1000", "total|1190",
                          "uuid|AB12CD34-0000-4000-8000-00000000ABCD", "version|3.3", "tipo_comprobante|I", "fiscal_year|2021", "fiscal_period_s|Marzo", "moneda|MXN",
                          "tipo_de_cambio|1", "FormaDePago|03", "MetodoDePago|PUE", "Cancelado|False"}
            oRow(sPar.Split("|"c)(0)) = sPar.Split("|"c)(1)
        Next
        ' The xml column holds the whole file text.
        oRow("xml") = IO.File.ReadAllText(m_File)

        Dim oMaestra As CLS_gMaestraInfo = CLS_IoXMLBAL.CreategMaestraObject(oRow)
        ' The gMaestra record and the comprobante with its lines share one transaction; Save
        ' returns the new gMaestra ID, which the comprobante then links to.
        Using oTran As New CLS_SqlCommandWithTransaction(sConn)
            oMaestra.ID = New CLS_gMaestraBAL().Save(oMaestra, Nothing, oTran)
            Call New CLS_gComprobanteBAL().Save(CLS_IoXMLBAL.CreategComprobanteObject3_3(Nothing, m_File, oMaestra.ID), oTran)
            ' The commit comes before the transfers, which are saved afterwards on their own
            ' connection outside the transaction.
            oTran.CommitTransaction()
        End Using
        ' The transfers take the gMaestra ID as their IdComprobante, which is how the last query
        ' finds them.
        For Each oTraslado In CLS_IoXMLBAL.ImpuestosTrasladosComprobante3_3(Nothing, m_File, oMaestra.ID)
            Call New CLS_gTrasladosBAL().Save(oTraslado, sConn)
        Next

        ' Runs a query with @Id set to the new ID and joins each row's values with pipes into one
        ' string.
        Dim Leer = Function(sSql As String) SqlHelper.ExecuteDatatable(sSql, sConn, New SqlClient.SqlParameter("@Id", oMaestra.ID)).Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) v.ToString())))
        ' TipoComprobante "I" is stored as INGRESO, and the amounts carry six decimals; the stored
        ' stamp time must equal the stamp's local time converted to UTC, in DateTime.ToString
        ' form.
        Assert.Equal({"AB12CD34-0000-4000-8000-00000000ABCD|EMI010101AAA|REC020202BBB|INGRESO|1190.000000|160.000000|" & DateTimeOffset.Parse("2021-03-04T10:25:00", Nothing).UtcDateTime.ToString()},
                     Leer("SELECT uuid, RFCEmisor, RFCReceptor, TipoComprobante, Total, Iva, FechaTimbrado FROM gMaestra WHERE ID = @Id"))
        ' The one line is stored with Cantidad 2 and Importe 1000, joined to the comprobante
        ' through ComprobanteId.
        Assert.Equal({"AB12CD34-0000-4000-8000-00000000ABCD|Pieza|2.000000|1000.000000"},
                     Leer("SELECT c.UUID, d.Descripcion, d.Cantidad, d.Importe FROM gComprobanteENC c JOIN gComprobanteDET d ON d.ComprobanteId = c.Id WHERE c.IdgMaestra = @Id"))
        ' Both header transfers are stored, IVA before IEPS in the order of their Ids.
        Assert.Equal({"002|160.000000", "003|30.000000"}, Leer("SELECT Clave_Impuesto, importe FROM gTraslados WHERE IdComprobante = @Id ORDER BY Id"))
    End Sub
End Class

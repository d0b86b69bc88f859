' Turns one CFDI document's data and its optional complements into new rows appended to in-memory
' DataTables kept in BooksList, each table found by its TableName. Rows go into these tables in a
' fixed order: an optional file attachment row, then a summary comprobante row and a detailed
' comprobante row, then concept lines with their taxes, then header taxes, then payment complement
' rows, then foreign-trade rows, then an order-number addenda and food-voucher rows. Parent and
' child rows are linked through counters that live outside the call and keep growing across calls.
' A parent row takes the current counter value, the counter is incremented, and its children store
' the counter minus one. Success returns an empty string; any exception is caught and its message
' is returned instead.
Imports System.IO
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Complementos
Imports LORVAVEX.PROCNASA.DataLayer
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA
Imports ThoughtWorks.QRCode.Codec
Imports System.Drawing.Imaging
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Data.Core.DataLayer


Namespace DataLayer
Partial Public Class CLS_gMaestraDAL


    ''' <summary>
    ''' Builds every row for one document and reports the outcome as text: String.Empty on success,
    ''' the exception message on failure. The caller must therefore inspect the returned string
    ''' rather than wait for an exception. Each row is added with Rows.Add as soon as it is filled,
    ''' so a failure part way through leaves the rows already added in their tables. Every table is
    ''' looked up with List.Find by name. When a name is absent, Find returns Nothing, and the
    ''' following NewRow call throws into the Catch. gUsuario must be set before the call, because
    ''' each row reads its Iniciales.
    ''' </summary>
    Function BuildDataBooksG(ByVal MaestraInfo As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo,
                             ByVal ComprobanteInfo As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gComprobanteInfo,
                             ByVal ImpuestosTrasladados As List(Of LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gTrasladosInfo),
                             ByVal ImpuestosRetenidos As List(Of LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gRetencionesInfo),
                             ByVal Pagos As List(Of LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_Pago),
                             ByVal ComercioExterior As List(Of LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Complementos.CLS_ComercioExteriorInfo),
                             Optional ByVal FileName As String = "",
                             Optional ByVal AddendanumOrden As CLS_AddendaNumOrden_Info = Nothing,
                             Optional ByVal ValesDeDespensa As CLS_ValesDeDespensa_Info = Nothing) As String
        Try
            MaestraInfo.RazonSocialEmisor = MaestraInfo.RazonSocialEmisor
            MaestraInfo.RazonSocialReceptor = MaestraInfo.RazonSocialReceptor
            MaestraInfo.Serie = MaestraInfo.Serie
            MaestraInfo.Folio = MaestraInfo.Folio
            MaestraInfo.Informacion = MaestraInfo.Informacion
            MaestraInfo.AcuseCancelado = MaestraInfo.AcuseCancelado
            MaestraInfo.ClaveNomina = MaestraInfo.ClaveNomina
            MaestraInfo.PeriodicidadPago = MaestraInfo.PeriodicidadPago

            'Primer complemento 
            'Si es tipo de comprobante Pago , se recorre este metodo agregando los documentos o conceptos 
            'Complemento de Pagos v.1.0
            If Pagos IsNot Nothing AndAlso Pagos.Count > 0 Then
                'Fecha y monto
                MaestraInfo.FechaPago = Convert.ToDateTime(Pagos(0).FechaPago)
                ' Only the first payment feeds the master FechaPago and MontoPago. An empty or
                ' Nothing Monto gives 0 instead of reaching Convert.ToDecimal. The date conversion
                ' just before has no such guard, so an unparsable FechaPago ends the whole call
                ' through the Catch.
                MaestraInfo.MontoPago = If(Not String.IsNullOrEmpty(Pagos(0).Monto), Convert.ToDecimal(Pagos(0).Monto), 0)
            End If


            '----------------Agrega los datos para la tabla gMaestra------------------------------'
            Dim Fecha_Pago = MaestraInfo.FechaPago
            ' The yyyy-MM-dd HH:mm:ss format drops fractions of a second; for example, 2:05:07.930
            ' PM becomes 14:05:07. Without payments, FechaPago keeps whatever the caller set. The
            ' Year check further down decides whether this text is written at all.
            Dim _fecha_pago = Fecha_Pago.ToString("yyyy-MM-dd HH:mm:ss") 'remove milisegundos
            ' The existence test swaps .zipped for .xml in FileName, and that .xml path also
            ' supplies the Name and Length stored in the attachment row. With the default empty
            ' FileName, File.Exists returns False, so no attachment row is created and
            ' IdFileAttach stays as it is.
            Dim existeArchivo As Boolean = File.Exists(FileName.Replace(".zipped", ".xml"))
            If existeArchivo Then
                BooksList.Find(Function(x) x.TableName = "gMaestra")
                ' The attachment row uses the current IdFileAttach. The comprobante row later
                ' receives the same value in ArchivosAdjuntos_ID before the counter advances, and
                ' that shared number is what ties the two rows together.
                Dim gMaestrarow = BooksList.Find(Function(x) x.TableName = "gMaestra").DataContent.NewRow()
                Dim archivo As New FileInfo(FileName.Replace(".zipped", ".xml"))
                gMaestrarow("") = IdFileAttach
                gMaestrarow("") = archivo.Name
                gMaestrarow("") = archivo.Length
                ' The file content is loaded as a byte array and held in the row, so memory use
                ' grows with the size of each attached file.
                gMaestrarow("") = LORVAVEX.PROCNASA.BusinessLayer.CLS_FileAccess.GetFileAsByteArray(FileName)
                gMaestrarow("") = DateTime.Now
                gMaestrarow("") = ""
                gMaestrarow("") = ""
                gMaestrarow("") = IdMaestra
                BooksList.Find(Function(x) x.TableName = "gMaestra").DataContent.Rows.Add(gMaestrarow)
            End If
            '------------------------------------------------------------------------------------'

            BooksList.Find(Function(x) x.TableName = "gComprobante")


            ' The gComprobante row carries the summary of the document: uuid, stamp and invoice
            ' times, series and folio, parties, totals, payroll keys, flags and the raw XML. Text
            ' values from MaestraInfo pass through Funciones.sqlEscape and, for most columns,
            ' Funciones.StringLimit with a per-column number. The limit is applied after escaping,
            ' so it counts the escaped text.
            Dim gComprobanterow = BooksList.Find(Function(x) x.TableName = "gComprobante").DataContent.NewRow()

            gComprobanterow("gComprobante_ID") = 0
            ' Audit columns are filled the same way in most tables this method touches:
            ' modification time as text with second precision, user initials from gUsuario, and
            ' logical-delete and active flags.
            gComprobanterow("FchUltimaModificacion") = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
            gComprobanterow("Iniciales") = gUsuario.Iniciales
            gComprobanterow("BorradoLogico") = 0
            gComprobanterow("IdRegistroMinetra") = 0
            gComprobanterow("Activo") = 1

            ' IdMaestra is read here but only advanced at the very end. Every row built during
            ' this call therefore points to the same master number.
            gComprobanterow("gMaestra_ID") = IdMaestra

            gComprobanterow("uuid") = MaestraInfo.uuid
            ' Both stamp and invoice times are stored as formatted text with second precision
            ' rather than as DateTime values.
            gComprobanterow("FchTimbrado") = MaestraInfo.FechaTimbrado.ToString("yyyy-MM-dd HH:mm:ss")
            gComprobanterow("FchFacturacion") = MaestraInfo.FechaFacturacion.ToString("yyyy-MM-dd HH:mm:ss")
            ' Serie and Folio are only passed through StringLimit, without sqlEscape, unlike the
            ' surrounding text columns.
            gComprobanterow("serie") = Funciones.StringLimit(MaestraInfo.Serie, 100, String.Empty)
            gComprobanterow("Folio") = Funciones.StringLimit(MaestraInfo.Folio, 100, String.Empty)
            gComprobanterow("Origen") = Funciones.StringLimit(Funciones.sqlEscape(MaestraInfo.Origen), 100, String.Empty)
            gComprobanterow("TipoDeComprobante") = Funciones.sqlEscape(MaestraInfo.TipoComprobante)
            gComprobanterow("Agrupacion_Id") = MaestraInfo.AgrupacionId
            gComprobanterow("EmisorRFC") = Funciones.StringLimit(Funciones.sqlEscape(MaestraInfo.RFCEmisor), 300, String.Empty)
            ' Carriage returns in the business name become spaces before escaping and limiting. A
            ' Nothing RazonSocialEmisor or RazonSocialReceptor makes Replace throw, which ends the
            ' call through the Catch.
            gComprobanterow("EmisorRazonSocial") = Funciones.StringLimit(Funciones.sqlEscape(MaestraInfo.RazonSocialEmisor.Replace(CHR(13), " ")), 500, String.Empty)
            gComprobanterow("ReceptorRFC") = Funciones.StringLimit(Funciones.sqlEscape(MaestraInfo.RFCReceptor), 300, String.Empty)
            gComprobanterow("ReceptorRazonSocial") = Funciones.StringLimit(Funciones.sqlEscape(MaestraInfo.RazonSocialReceptor.Replace(CHR(13), " ")), 500, String.Empty)
            ' Monetary amounts, the exchange rate, year and month are copied as they come from
            ' MaestraInfo, without conversion.
            gComprobanterow("Subtotal") = MaestraInfo.Subtotal
            gComprobanterow("Descuento") = MaestraInfo.Descuento
            gComprobanterow("Iva") = MaestraInfo.Iva
            gComprobanterow("ISHPorcentaje") = MaestraInfo.ISHPorcentaje
            gComprobanterow("ISHImporte") = MaestraInfo.ISHImporte
            gComprobanterow("Total") = MaestraInfo.Total
            gComprobanterow("Moneda") = Funciones.StringLimit(Funciones.sqlEscape(MaestraInfo.Moneda), 500, String.Empty)
            gComprobanterow("TipoDeCambio") = MaestraInfo.TipoDeCambio
            gComprobanterow("Anio") = MaestraInfo.Año
            gComprobanterow("Mes") = MaestraInfo.Mes
            gComprobanterow("ClaveNomina") = Funciones.StringLimit(Funciones.sqlEscape(Convert.ToString(MaestraInfo.ClaveNomina)), 300, String.Empty)
            gComprobanterow("TipoNomina") = Funciones.StringLimit(Funciones.sqlEscape(Convert.ToString(MaestraInfo.TipoNomina)), 300, String.Empty)
            gComprobanterow("PeriodicidadPago") = Funciones.StringLimit(Funciones.sqlEscape(Convert.ToString(MaestraInfo.PeriodicidadPago)), 300, String.Empty)
            ' A default DateTime has Year 1, so a document without a payment date leaves the
            ' FechaPago column unset instead of storing that default value. Any real date passes
            ' the check and writes the text prepared earlier in _fecha_pago.
            If MaestraInfo.FechaPago.Year > 1 Then
                gComprobanterow("FechaPago") = _fecha_pago
            End If
            ' Boolean flags such as Cancelado are stored as the text "1" or "0".
            gComprobanterow("Cancelado") = If(MaestraInfo.Cancelado, "1", "0")
            gComprobanterow("Informacion") = Funciones.sqlEscape(MaestraInfo.Informacion)
            gComprobanterow("") = If(MaestraInfo.IsValid, "1", "0")
            'nuevos campos 2014
            '13/11/2014
            gComprobanterow("XML") = Funciones.sqlEscape(MaestraInfo.XML.Replace(ChrW(&HFEFF), ""))
            ' An attachment id is written and IdFileAttach advanced only when the attachment row
            ' was created, so the counter counts attachment rows, not documents. Example: with
            ' IdFileAttach at 40 and the file present, the attachment row and ArchivosAdjuntos_ID
            ' both get 40 and the counter moves to 41. Without the file, neither happens and the
            ' next document can use 40.
            If existeArchivo Then
                gComprobanterow("ArchivosAdjuntos_ID") = IdFileAttach
                IdFileAttach += 1
            End If
            gComprobanterow("Acuse_Contabilizado") = If(MaestraInfo.CanceladoContabilizado, "1", "0")
            ' Nothing is replaced by an empty string so the Replace on the next line cannot throw.
            ' The change is made on MaestraInfo itself, so the caller sees an empty AcuseCancelado
            ' afterwards.
            If MaestraInfo.AcuseCancelado Is Nothing Then MaestraInfo.AcuseCancelado = String.Empty
            gComprobanterow("Acuse") = Funciones.sqlEscape(MaestraInfo.AcuseCancelado.Replace(ChrW(&HFEFF), ""))
            gComprobanterow("VersionCFDI") = MaestraInfo.VersionCFDI
            gComprobanterow("FormaDePago") = Funciones.StringLimit(Funciones.sqlEscape(MaestraInfo.FormaDePago), 50, String.Empty)
            gComprobanterow("MetodoDePago") = Funciones.StringLimit(Funciones.sqlEscape(MaestraInfo.MetodoDePago), 50, String.Empty)
            ' EgresoMontoPago receives MontoPago, which is the first payment's Monto when payments
            ' exist and the caller's own value otherwise.
            gComprobanterow("EgresoMontoPago") = MaestraInfo.MontoPago
            gComprobanterow("Observaciones1") = MaestraInfo.Observaciones1
            gComprobanterow("Observaciones2") = MaestraInfo.Observaciones2
            gComprobanterow("Observaciones3") = MaestraInfo.Observaciones3
            gComprobanterow("Observaciones4") = MaestraInfo.Observaciones4
            gComprobanterow("Observaciones5") = MaestraInfo.Observaciones5

            ' The summary row is added before the detailed row is built, so it stays in
            ' gComprobante even if a later step throws.
            BooksList.Find(Function(x) x.TableName = "gComprobante").DataContent.Rows.Add(gComprobanterow)
            '-------------------------------------------------GComprobanteB Recibidos ---------------------------------------------------------'
            BooksList.Find(Function(x) x.TableName = "gComprobanteB")

            ' The detailed comprobante row is built from ComprobanteInfo rather than MaestraInfo.
            ' It holds full issuer and receiver addresses, seals, related-CFDI data and usage
            ' codes.
            Dim gComprobanteBrow = BooksList.Find(Function(x) x.TableName = "gComprobanteB").DataContent.NewRow()

            gComprobanteBrow("gComprobante_ID") = 0
            gComprobanteBrow("FchUltimaModificacion") = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
            gComprobanteBrow("Iniciales") = gUsuario.Iniciales
            gComprobanteBrow("BorradoLogico") = 0
            gComprobanteBrow("IdRegistroMinetra") = 0
            gComprobanteBrow("Activo") = 1

            ' This assignment replaces the 0 written a few statements earlier, so the row ends up
            ' with the current IdComprobante. The concept rows built below store the same value as
            ' their document link.
            gComprobanteBrow("gComprobante_ID") = IdComprobante
            gComprobanteBrow("gMaestra_ID") = IdMaestra
            gComprobanteBrow("uuid") = Funciones.sqlEscape(ComprobanteInfo.UUID)
            gComprobanteBrow("Serie") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.Serie), 255, String.Empty)
            gComprobanteBrow("Folio") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.Folio), 255, String.Empty)
            ' FchTimbrado is stored as the value ComprobanteInfo holds, not as formatted text as
            ' in the gComprobante row.
            gComprobanteBrow("FchTimbrado") = ComprobanteInfo.FechaTimbrado
            gComprobanteBrow("Emisor_RFC") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.EmisorRFC), 500, String.Empty)
            gComprobanteBrow("Emisor_RazonSocial") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.EmisorRazonSocial), 500, String.Empty)
            gComprobanteBrow("Emisor_Calle") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.EmisorCalle), 500, String.Empty)
            gComprobanteBrow("Emisor_CodigoPostal") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.EmisorCodigoPostal), 300, String.Empty)
            gComprobanteBrow("Emisor_Colonia") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.EmisorColonia), 500, String.Empty)
            gComprobanteBrow("Emisor_Estado") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.EmisorEstado), 500, String.Empty)
            gComprobanteBrow("Emisor_Municipio") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.EmisorMunicipio), 500, String.Empty)
            gComprobanteBrow("Emisor_NoExterior") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.EmisorNoExterior), 500, String.Empty)
            gComprobanteBrow("Emisor_Pais") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.EmisorPais), 500, String.Empty)
            gComprobanteBrow("Receptor_RFC") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.ReceptorRFC), 500, String.Empty)
            gComprobanteBrow("Receptor_RazonSocial") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.ReceptorRazonSocial), 500, String.Empty)
            gComprobanteBrow("Receptor_Calle") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.ReceptorCalle), 500, String.Empty)
            gComprobanteBrow("Receptor_CodigoPostal") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.ReceptorCodigoPostal), 500, String.Empty)
            gComprobanteBrow("Receptor_Colonia") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.ReceptorColonia), 500, String.Empty)
            gComprobanteBrow("Receptor_Estado") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.ReceptorEstado), 500, String.Empty)
            gComprobanteBrow("Receptor_Municipio") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.ReceptorMunicipio), 500, String.Empty)
            gComprobanteBrow("Receptor_NoExterior") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.ReceptorNoExterior), 500, String.Empty)
            gComprobanteBrow("Receptor_pais") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.ReceptorPais), 500, String.Empty)

            gComprobanteBrow("Subtotal") = ComprobanteInfo.Subtotal
            gComprobanteBrow("Descuento") = ComprobanteInfo.Descuento
            gComprobanteBrow("Iva") = ComprobanteInfo.Iva
            gComprobanteBrow("Total") = ComprobanteInfo.Total
            gComprobanteBrow("FormaDePago") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.FormaDePago), 500, String.Empty)
            gComprobanteBrow("Confirmacion") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.Confirmacion), 255, String.Empty)
            gComprobanteBrow("CfdiRelacionadoTipoRelacion") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.CfdiRelacionadoTipoRelacion), 255, String.Empty)
            gComprobanteBrow("CfdiRelacionadoUUID") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.CfdiRelacionadoUUID), 4000, String.Empty)
            gComprobanteBrow("Receptor_Residenciafiscal") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.ReceptorResidenciafiscal), 255, String.Empty)
            gComprobanteBrow("Receptor_Numregidtrib") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.ReceptorNumregidtrib), 255, String.Empty)
            gComprobanteBrow("Receptor_UsoCFDI") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.ReceptorUsoCFDI), 255, String.Empty)
            ' The two seals are escaped but not passed through StringLimit, so they are stored at
            ' full length.
            gComprobanteBrow("SelloCFD") = Funciones.sqlEscape(ComprobanteInfo.SelloCFD)
            gComprobanteBrow("SelloSAT") = Funciones.sqlEscape(ComprobanteInfo.SelloSAT)
            gComprobanteBrow("NoCertificadoSAT") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.NoCertificadoSAT), 500, String.Empty)
            gComprobanteBrow("CantidadConLetra") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.CantidadConLetra), 500, String.Empty)
            gComprobanteBrow("CondicionesDePago") = Funciones.StringLimit(Funciones.sqlEscape(ComprobanteInfo.CondicionesDePago), 255, String.Empty)
            '-------------------------------------------------GComprobanteB ---------------------------------------------------------'
            BooksList.Find(Function(x) x.TableName = "gComprobanteB").DataContent.Rows.Add(gComprobanteBrow)

            '-------------------------------------------------GComprobanteDetalleB ---------------------------------------------------------'
            If ComprobanteInfo.Detalle IsNot Nothing AndAlso ComprobanteInfo.Detalle.Count > 0 Then
                ' Each concept line becomes one gComprobanteDetalleB row linked to the document
                ' through IdComprobante, and each of its tax entries becomes a gImpuestoProductoB
                ' row. The tax rows are added before the concept row itself. Both rely on the
                ' current IdDetalleComprobante, which advances only after the concept row is
                ' added. Example: with IdDetalleComprobante at 5 and a concept with two taxes,
                ' both tax rows store 5, the concept row is added, and the counter moves to 6 for
                ' the next concept.
                For Each item As CLS_gComprobanteDetalleInfo In ComprobanteInfo.Detalle
                    Dim gComprobanteDetallerow = BooksList.Find(Function(x) x.TableName = "gComprobanteDetalleB").DataContent.NewRow()

                    gComprobanteDetallerow("gComprobante_ID") = 0
                    ' The document link is the current IdComprobante, the same value written to
                    ' the gComprobanteB row.
                    gComprobanteDetallerow("gComprobante_ID") = IdComprobante
                    gComprobanteDetallerow("FchUltimaModificacion") = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
                    gComprobanteDetallerow("Iniciales") = gUsuario.Iniciales
                    gComprobanteDetallerow("Activo") = 1

                    gComprobanteDetallerow("Cantidad") = item.Cantidad
                    gComprobanteDetallerow("Descripcion") = Funciones.StringLimit(Funciones.sqlEscape(item.Descripcion), 500, String.Empty)
                    gComprobanteDetallerow("Importe") = item.Importe
                    gComprobanteDetallerow("NoIdentificacion") = Funciones.StringLimit(Funciones.sqlEscape(item.NoIdentificacion), 500, String.Empty)
                    gComprobanteDetallerow("Unidad") = Funciones.StringLimit(Funciones.sqlEscape(item.Unidad), 500, String.Empty)
                    gComprobanteDetallerow("valorUnitario") = item.valorUnitario
                    ' ClaveProdServ and ClaveUnidad become empty strings when Nothing before
                    ' escaping. The other text fields on this row are escaped as they come.
                    gComprobanteDetallerow("claveProdServ") = Funciones.StringLimit(Funciones.sqlEscape(If(item.ClaveProdServ Is Nothing, String.Empty, item.ClaveProdServ)), 500, String.Empty)
                    gComprobanteDetallerow("ClaveUnidad") = Funciones.StringLimit(Funciones.sqlEscape(If(item.ClaveUnidad Is Nothing, String.Empty, item.ClaveUnidad)), 500, String.Empty)
                    gComprobanteDetallerow("Descuento") = item.DescuentoC
                    ' The Tras_ and Ret_ columns hold one transferred and one withheld tax
                    ' directly on the concept row. The full list of the concept's taxes, when
                    ' present, goes to gImpuestoProductoB just below.
                    gComprobanteDetallerow("Tras_Base") = item.Tras_Base
                    gComprobanteDetallerow("Tras_Impuesto") = Funciones.StringLimit(Funciones.sqlEscape(item.Tras_Impuesto), 500, String.Empty)
                    gComprobanteDetallerow("Tras_TipoFactor") = Funciones.StringLimit(Funciones.sqlEscape(item.Tras_TipoFactor), 500, String.Empty)
                    gComprobanteDetallerow("Tras_TasaoCuota") = item.Tras_TasaoCuota
                    gComprobanteDetallerow("Tras_Importe") = item.Tras_Importe
                    gComprobanteDetallerow("Ret_Base") = item.Ret_Base
                    gComprobanteDetallerow("Ret_Impuesto") = Funciones.StringLimit(Funciones.sqlEscape(item.Ret_Impuesto), 500, String.Empty)
                    gComprobanteDetallerow("Ret_TipoFactor") = Funciones.StringLimit(Funciones.sqlEscape(item.Ret_TipoFactor), 500, String.Empty)
                    gComprobanteDetallerow("Ret_TasaoCuota") = item.Ret_TasaoCuota
                    gComprobanteDetallerow("Ret_Importe") = item.Ret_Importe


                    ' Tax rows are written only when item.Impuesto has entries. A concept without
                    ' taxes still gets its own row.
                    If item.Impuesto IsNot Nothing AndAlso item.Impuesto.Count > 0 Then
                        For Each _item As CLS_ImpuestoProducto_Info In item.Impuesto
                            Dim _gInpuestoProductoBrow = BooksList.Find(Function(x) x.TableName = "gImpuestoProductoB").DataContent.NewRow()

                            _gInpuestoProductoBrow("gComprobanteDetalle_ID") = 0
                            _gInpuestoProductoBrow("FchUltimaModificacion") = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
                            _gInpuestoProductoBrow("Iniciales") = gUsuario.Iniciales
                            _gInpuestoProductoBrow("Activo") = 1
                            _gInpuestoProductoBrow("BorradoLogico") = 0
                            _gInpuestoProductoBrow("IdRegistroMinetra") = 0
                            ' IdImpuestoProducto numbers each product tax row and advances once
                            ' per tax across all concepts and across calls.
                            _gInpuestoProductoBrow("gComprobante_ID") = IdImpuestoProducto

                            _gInpuestoProductoBrow("ComprobanteDetalle_Id") = IdDetalleComprobante
                            _gInpuestoProductoBrow("Base") = _item.Base
                            _gInpuestoProductoBrow("Importe") = _item.Importe
                            ' Unlike the concept fields, the product tax values are copied without
                            ' sqlEscape or StringLimit.
                            _gInpuestoProductoBrow("Impuesto") = _item.Impuesto
                            _gInpuestoProductoBrow("TasaOCuota") = _item.TasaOCuota
                            _gInpuestoProductoBrow("Tipo") = _item.Tipo
                            _gInpuestoProductoBrow("TipoFactor") = _item.TipoFactor

                            BooksList.Find(Function(x) x.TableName = "gImpuestoProductoB").DataContent.Rows.Add(_gInpuestoProductoBrow)
                            IdImpuestoProducto += 1
                        Next
                    End If

                    ' The concept row is added only after all of its tax rows.
                    ' IdDetalleComprobante then advances so the next concept's taxes get a new
                    ' number.
                    BooksList.Find(Function(x) x.TableName = "gComprobanteDetalleB").DataContent.Rows.Add(gComprobanteDetallerow)
                    IdDetalleComprobante += 1
                Next
            End If

            '---Impuestos trasladados---'
            If ImpuestosTrasladados IsNot Nothing AndAlso ImpuestosTrasladados.Count > 0 Then
                ' Header transferred taxes go to gTrasladosB and are numbered by IdImpuestoTras.
                ' The payment complement further down adds its own transfers to the same table
                ' with the same counter, so the numbering continues across both. Example: starting
                ' at 10, two header taxes take 10 and 11, and the first payment transfer later
                ' takes 12.
                For Each ImpuestoTrasladado As CLS_gTrasladosInfo In ImpuestosTrasladados
                    Dim gTrasladosrow = BooksList.Find(Function(x) x.TableName = "gTrasladosB").DataContent.NewRow()
                    gTrasladosrow("gComprobante_Id") = IdImpuestoTras
                    gTrasladosrow("gMaestra_ID") = IdMaestra
                    gTrasladosrow("gComprobante_ID") = 0
                    gTrasladosrow("FchUltimaModificacion") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
                    gTrasladosrow("Iniciales") = gUsuario.Iniciales
                    gTrasladosrow("BorradoLogico") = 0
                    gTrasladosrow("IdRegistroMinetra") = 0
                    gTrasladosrow("Activo") = 1
                    ' Only the tax name is escaped and limited (250); tasa and importe are copied
                    ' as values.
                    gTrasladosrow("Impuestos") = Funciones.StringLimit(Funciones.sqlEscape(ImpuestoTrasladado.impuesto), 250, String.Empty)
                    gTrasladosrow("Tasa") = ImpuestoTrasladado.tasa
                    gTrasladosrow("Importe") = ImpuestoTrasladado.importe
                    BooksList.Find(Function(x) x.TableName = "gTrasladosB").DataContent.Rows.Add(gTrasladosrow)
                    IdImpuestoTras += 1
                Next
            End If


            '---'Impuestos retenidos---'
            If ImpuestosRetenidos IsNot Nothing AndAlso ImpuestosRetenidos.Count > 0 Then
                ' Withheld taxes follow the same pattern in gRetencionesB with their own
                ' IdImpuestoRet counter. They store name and amount but no rate.
                For Each ImpuestoRetenido As Core.EntityObjects.CLS_gRetencionesInfo In ImpuestosRetenidos
                    Dim gRetencionesrow = BooksList.Find(Function(x) x.TableName = "gRetencionesB").DataContent.NewRow()
                    gRetencionesrow("gComprobante_Id") = IdImpuestoRet
                    gRetencionesrow("gMaestra_ID") = IdMaestra
                    gRetencionesrow("gComprobante_ID") = 0
                    gRetencionesrow("FchUltimaModificacion") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
                    gRetencionesrow("Iniciales") = gUsuario.Iniciales
                    gRetencionesrow("BorradoLogico") = 0
                    gRetencionesrow("IdRegistroMinetra") = 0
                    gRetencionesrow("Activo") = 1
                    gRetencionesrow("Impuestos") = Funciones.StringLimit(Funciones.sqlEscape(ImpuestoRetenido.impuesto), 250, String.Empty)
                    gRetencionesrow("Importe") = ImpuestoRetenido.importe
                    BooksList.Find(Function(x) x.TableName = "gRetencionesB").DataContent.Rows.Add(gRetencionesrow)
                    IdImpuestoRet += 1
                Next
            End If

            '---Datos del Complemento de pagos v. 1.0 ---'.
            If Pagos IsNot Nothing AndAlso Pagos.Count > 0 Then
                ' For each payment, the gPagosB row is added and IdPago advanced first. Its
                ' related documents and tax groups then refer back with IdPago - 1. Example: with
                ' IdPago at 7, the payment row gets 7, IdPago becomes 8, and each of its documents
                ' and tax groups stores 8 - 1 = 7.
                For Each pago As CLS_Pago In Pagos
                    Dim gPagosrow = BooksList.Find(Function(x) x.TableName = "gPagosB").DataContent.NewRow()
                    gPagosrow("gPagos_Id") = IdPago
                    gPagosrow("gMaestra_ID") = IdMaestra
                    gPagosrow("gComprobante_ID") = 0
                    gPagosrow("FchUltimaModificacion") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
                    gPagosrow("Iniciales") = gUsuario.Iniciales
                    gPagosrow("BorradoLogico") = 0
                    gPagosrow("IdRegistroMinetra") = 0
                    gPagosrow("Activo") = 1
                    ' Every payment value, including FechaPago and Monto, is stored as escaped
                    ' text rather than converted. Most go through StringLimit with 50, and the
                    ' name of the ordering bank uses 300.
                    gPagosrow("CadPago") = Funciones.sqlEscape(pago.CadPago)
                    gPagosrow("CertPago") = Funciones.StringLimit(Funciones.sqlEscape(pago.CertPago), 500, String.Empty)
                    gPagosrow("CtaBeneficiario") = Funciones.StringLimit(Funciones.sqlEscape(pago.CtaBeneficiario), 50, String.Empty)
                    gPagosrow("CtaOrdenante") = Funciones.StringLimit(Funciones.sqlEscape(pago.CtaOrdenante), 50, String.Empty)
                    gPagosrow("FechaPago") = Funciones.sqlEscape(pago.FechaPago)
                    gPagosrow("FormaDePagoP") = Funciones.StringLimit(Funciones.sqlEscape(pago.FormaDePagoP), 50, String.Empty)
                    gPagosrow("MonedaP") = Funciones.StringLimit(Funciones.sqlEscape(pago.MonedaP), 50, String.Empty)
                    gPagosrow("Monto") = Funciones.StringLimit(Funciones.sqlEscape(pago.Monto), 50, String.Empty)
                    gPagosrow("NomBancoOrdExt") = Funciones.StringLimit(Funciones.sqlEscape(pago.NomBancoOrdExt), 300, String.Empty)
                    gPagosrow("NumOperacion") = Funciones.StringLimit(Funciones.sqlEscape(pago.NumOperacion), 100, String.Empty)
                    gPagosrow("RFC") = Funciones.StringLimit(Funciones.sqlEscape(pago.RFC), 50, String.Empty)
                    gPagosrow("RfcEmisorCtaBen") = Funciones.StringLimit(Funciones.sqlEscape(pago.RfcEmisorCtaBen), 50, String.Empty)
                    gPagosrow("RfcEmisorCtaOrd") = Funciones.StringLimit(Funciones.sqlEscape(pago.RfcEmisorCtaOrd), 50, String.Empty)
                    gPagosrow("SelloPago") = Funciones.StringLimit(Funciones.sqlEscape(pago.SelloPago), 500, String.Empty)
                    gPagosrow("TipoCadPago") = Funciones.StringLimit(Funciones.sqlEscape(pago.TipoCadPago), 50, String.Empty)
                    gPagosrow("TipoCambioP") = Funciones.StringLimit(Funciones.sqlEscape(pago.TipoCambioP), 50, String.Empty)
                    BooksList.Find(Function(x) x.TableName = "gPagosB").DataContent.Rows.Add(gPagosrow)
                    ' The counter advances before the children are built, which is why they use
                    ' IdPago - 1. pago.Documentos is iterated without a Nothing check, so each
                    ' payment must carry a list, possibly empty; otherwise the loop throws and the
                    ' call returns the message.
                    IdPago += 1
                    '---Documentos Relacionados del complemento de Pagos 1.0'
                    For Each DoctoRelacionado As CLS_DoctoRelacionado In pago.Documentos
                        ' Each related document takes its own IdPagoDocto and points to its
                        ' payment through IdPago - 1. Amounts and installment numbers are kept as
                        ' limited text.
                        Dim gPDoctoRelacionadoB = BooksList.Find(Function(x) x.TableName = "gPDoctoRelacionadoB").DataContent.NewRow()
                        gPDoctoRelacionadoB("gPDoctoRelacionado_ID") = IdPagoDocto
                        gPDoctoRelacionadoB("gPagos_ID") = IdPago - 1
                        gPDoctoRelacionadoB("gComprobante_ID") = 0
                        gPDoctoRelacionadoB("FchUltimaModificacion") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
                        gPDoctoRelacionadoB("Iniciales") = gUsuario.Iniciales
                        gPDoctoRelacionadoB("BorradoLogico") = 0
                        gPDoctoRelacionadoB("IdRegistroMinetra") = 0
                        gPDoctoRelacionadoB("Activo") = 1
                        gPDoctoRelacionadoB("Folio") = Funciones.StringLimit(Funciones.sqlEscape(DoctoRelacionado.Folio), 50, String.Empty)
                        gPDoctoRelacionadoB("IdDocumento") = Funciones.StringLimit(Funciones.sqlEscape(DoctoRelacionado.IdDocumento), 50, String.Empty)
                        gPDoctoRelacionadoB("ImpPagado") = Funciones.StringLimit(Funciones.sqlEscape(DoctoRelacionado.ImpPagado), 50, String.Empty)
                        gPDoctoRelacionadoB("ImpSaldoAnt") = Funciones.StringLimit(Funciones.sqlEscape(DoctoRelacionado.ImpSaldoAnt), 50, String.Empty)
                        gPDoctoRelacionadoB("ImpSaldoInsoluto") = Funciones.StringLimit(Funciones.sqlEscape(DoctoRelacionado.ImpSaldoInsoluto), 50, String.Empty)
                        gPDoctoRelacionadoB("MetodoDePagoDR") = Funciones.StringLimit(Funciones.sqlEscape(DoctoRelacionado.MetodoDePagoDR), 50, String.Empty)
                        gPDoctoRelacionadoB("MonedaDR") = Funciones.StringLimit(Funciones.sqlEscape(DoctoRelacionado.MonedaDR), 50, String.Empty)
                        gPDoctoRelacionadoB("NumParcialidad") = Funciones.StringLimit(Funciones.sqlEscape(DoctoRelacionado.NumParcialidad), 50, String.Empty)
                        gPDoctoRelacionadoB("Serie") = Funciones.StringLimit(Funciones.sqlEscape(DoctoRelacionado.Serie), 50, String.Empty)
                        gPDoctoRelacionadoB("TipoCambioDR") = Funciones.StringLimit(Funciones.sqlEscape(DoctoRelacionado.TipoCambioDR), 50, String.Empty)
                        BooksList.Find(Function(x) x.TableName = "gPDoctoRelacionadoB").DataContent.Rows.Add(gPDoctoRelacionadoB)
                        IdPagoDocto += 1
                    Next
                    '---Impuestos del Complemento de Pagos 1.0 ---'
                    If pago.Impuestos IsNot Nothing Then
                        ' A payment's tax groups are processed only when pago.Impuestos is set.
                        ' Each group row is added and IdPagoImpuesto advanced before its
                        ' withholdings and transfers are built, and those then store
                        ' IdPagoImpuesto - 1 as their group link.
                        For Each Impuesto As CLS_Impuestos In pago.Impuestos
                            Dim gImpuestosBrow = BooksList.Find(Function(x) x.TableName = "gImpuestosB").DataContent.NewRow()
                            gImpuestosBrow("gImpuestos_Id") = IdPagoImpuesto
                            gImpuestosBrow("gPagos_Id") = IdPago - 1
                            gImpuestosBrow("gComprobante_ID") = 0
                            gImpuestosBrow("FchUltimaModificacion") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
                            gImpuestosBrow("Iniciales") = gUsuario.Iniciales
                            gImpuestosBrow("BorradoLogico") = 0
                            gImpuestosBrow("IdRegistroMinetra") = 0
                            gImpuestosBrow("Activo") = 1
                            gImpuestosBrow("TotalImpuestosRetenidos") = Funciones.sqlEscape(Impuesto.TotalImpuestosRetenidos)
                            gImpuestosBrow("TotalImpuestosTrasladados") = Funciones.sqlEscape(Impuesto.TotalImpuestosTrasladados)
                            BooksList.Find(Function(x) x.TableName = "gImpuestosB").DataContent.Rows.Add(gImpuestosBrow)
                            IdPagoImpuesto += 1
                            ' ---Retenciones contenidos en Impuestos de Complemento de Pagos 1.0 ---'
                            For Each retencion As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_Retencion In Impuesto.Retenciones
                                ' Impuesto.Retenciones and Impuesto.Traslados are both iterated
                                ' without a Nothing check, so each tax group must provide both
                                ' lists. Each withholding row takes IdPagoRet and the group number
                                ' IdPagoImpuesto - 1.
                                Dim gRetencioncionesBrow = BooksList.Find(Function(x) x.TableName = "gRetencioncionesB").DataContent.NewRow()
                                gRetencioncionesBrow("gRetencioncione_ID") = IdPagoRet
                                gRetencioncionesBrow("gImpuesto_ID") = IdPagoImpuesto - 1
                                gRetencioncionesBrow("gComprobante_ID") = 0
                                gRetencioncionesBrow("FchUltimaModificacion") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
                                gRetencioncionesBrow("Iniciales") = gUsuario.Iniciales
                                gRetencioncionesBrow("BorradoLogico") = 0
                                gRetencioncionesBrow("IdRegistroMinetra") = 0
                                gRetencioncionesBrow("Activo") = 1
                                gRetencioncionesBrow("Importe") = Funciones.sqlEscape(retencion.Importe)
                                gRetencioncionesBrow("Impuesto") = Funciones.sqlEscape(retencion.Impuesto)
                                BooksList.Find(Function(x) x.TableName = "gRetencioncionesB").DataContent.Rows.Add(gRetencioncionesBrow)
                                IdPagoRet += 1
                            Next

                            '---Traslados contenidos en Impuestos de Complemento de Pagos 1.0 ---'
                            For Each traslado As EntityObjects.CLS_Traslado In Impuesto.Traslados
                                ' Payment transfers land in the same gTrasladosB table as the
                                ' header transfers and take the next IdImpuestoTras value. They
                                ' fill Impuesto, tasa and TipoFactor with escaped text instead of
                                ' the Impuestos and Tasa columns used by header transfers.
                                Dim gTrasladosBrow = BooksList.Find(Function(x) x.TableName = "gTrasladosB").DataContent.NewRow()
                                gTrasladosBrow("gComprobante_Id") = IdImpuestoTras
                                gTrasladosBrow("gMaestra_ID") = IdMaestra
                                gTrasladosBrow("gComprobante_ID") = 0
                                gTrasladosBrow("FchUltimaModificacion") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
                                gTrasladosBrow("Iniciales") = gUsuario.Iniciales
                                gTrasladosBrow("BorradoLogico") = 0
                                gTrasladosBrow("IdRegistroMinetra") = 0
                                gTrasladosBrow("Activo") = 1
                                gTrasladosBrow("Importe") = Funciones.sqlEscape(traslado.Importe)
                                gTrasladosBrow("Impuesto") = Funciones.sqlEscape(traslado.Impuesto)
                                gTrasladosBrow("tasa") = Funciones.sqlEscape(traslado.TasaOCuota)
                                gTrasladosBrow("TipoFactor") = Funciones.sqlEscape(traslado.TipoFactor)
                                BooksList.Find(Function(x) x.TableName = "gTrasladosB").DataContent.Rows.Add(gTrasladosBrow)
                                IdPagoTras += 1
                                IdImpuestoTras += 1
                            Next
                        Next

                    End If
                Next
            End If

            '---Comercio Exterior---'
            'DATOS DE COMERCIO EXTERIOR TABLAS (gOpComercioExterior, gOpComercioExteiorMercancias, gOpComercioExterioMercanciaDescripcion)
            If ComercioExterior IsNot Nothing AndAlso ComercioExterior.Count > 0 Then

                ' Each foreign-trade complement becomes one gOpComercioExterior row.
                ' IdComercioExterior advances right after the row is added, so its goods rows
                ' store IdComercioExterior - 1. Each good's specific descriptions likewise store
                ' IdComercioExteriorMercancia - 1.
                For Each Co As CLS_ComercioExteriorInfo In ComercioExterior
                    Dim gComercioExterioResApJudBorra = BooksList.Find(Function(x) x.TableName = "gOpComercioExterior").DataContent.NewRow()
                    gComercioExterioResApJudBorra("gOpComercioExterior_Id") = IdComercioExterior
                    gComercioExterioResApJudBorra("gMaestra_ID") = IdMaestra
                    gComercioExterioResApJudBorra("gComprobante_ID") = 0
                    gComercioExterioResApJudBorra("FchUltimaModificacion") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
                    gComercioExterioResApJudBorra("Iniciales") = gUsuario.Iniciales
                    gComercioExterioResApJudBorra("BorradoLogico") = 0
                    gComercioExterioResApJudBorra("IdRegistroMinetra") = 0
                    gComercioExterioResApJudBorra("Activo") = 1

                    gComercioExterioResApJudBorra("Version") = Funciones.sqlEscape(Co.Version)
                    gComercioExterioResApJudBorra("TipoOperacion") = Funciones.sqlEscape(Co.TipoOperacion)
                    gComercioExterioResApJudBorra("ClaveDePedimento") = Funciones.sqlEscape(Co.ClaveDePedimento)
                    gComercioExterioResApJudBorra("NumCertificadoOrigen") = Funciones.sqlEscape(Co.NumCertificadoOrigen)
                    gComercioExterioResApJudBorra("NumeroExportadorConfiable") = Funciones.sqlEscape(Co.NumeroExportadorConfiable)
                    gComercioExterioResApJudBorra("Incoterm") = Funciones.sqlEscape(Co.Incoterm)
                    gComercioExterioResApJudBorra("MotivoTraslado") = Funciones.sqlEscape(Co.MotivoTraslado)
                    ' With two arguments, If returns the first value when it is not Nothing, so a
                    ' missing CertificadoOrigen or Subdivision is stored as 0.
                    gComercioExterioResApJudBorra("CertificadoOrigen") = If(Co.CertificadoOrigen, 0)
                    gComercioExterioResApJudBorra("Subdivision") = If(Co.Subdivision, 0)
                    gComercioExterioResApJudBorra("TipoCambioUSD") = If(Co.TipoCambioUSD <> Nothing, Co.TipoCambioUSD, 0)
                    gComercioExterioResApJudBorra("TotalUSD") = If(Co.TotalUSD <> Nothing, Co.TotalUSD, 0)
                    gComercioExterioResApJudBorra("Observaciones") = Funciones.sqlEscape(Co.Observaciones)
                    ' Propietario, Emisor, Receptor, Destinatario and each of their Domicilio
                    ' objects are dereferenced directly, so every complement must supply all of
                    ' them. A missing one throws and the call returns the message, after the rows
                    ' written so far are already in their tables.
                    gComercioExterioResApJudBorra("NumRegIdTribOP") = Funciones.sqlEscape(Co.Propietario.NumRegIdTrib)
                    gComercioExterioResApJudBorra("ResidenciaFiscal") = Funciones.sqlEscape(Co.Propietario.ResidenciaFiscal)
                    gComercioExterioResApJudBorra("Curp") = Funciones.sqlEscape(Co.Emisor.Curp)
                    gComercioExterioResApJudBorra("Domicilio_Calle") = Funciones.sqlEscape(Co.Emisor.Domicilio.Calle)
                    gComercioExterioResApJudBorra("Domicilio_NumeroExterior") = Funciones.sqlEscape(Co.Emisor.Domicilio.NumeroExterior)
                    gComercioExterioResApJudBorra("Domicilio_NumeroInterior") = Funciones.sqlEscape(Co.Emisor.Domicilio.NumeroInterior)
                    gComercioExterioResApJudBorra("Domicilio_Colonia") = Funciones.sqlEscape(Co.Emisor.Domicilio.Colonia)
                    gComercioExterioResApJudBorra("Domicilio_Localidad") = Funciones.sqlEscape(Co.Emisor.Domicilio.Localidad)
                    gComercioExterioResApJudBorra("Domicilio_Referencia") = Funciones.sqlEscape(Co.Emisor.Domicilio.Referencia)
                    gComercioExterioResApJudBorra("Domicilio_Municipio") = Funciones.sqlEscape(Co.Emisor.Domicilio.Municipio)
                    gComercioExterioResApJudBorra("Domicilio_Estado") = Funciones.sqlEscape(Co.Emisor.Domicilio.Estado)
                    gComercioExterioResApJudBorra("Domicilio_Pais") = Funciones.sqlEscape(Co.Emisor.Domicilio.Pais)
                    gComercioExterioResApJudBorra("Domicilio_CodigoPostal") = Funciones.sqlEscape(Co.Emisor.Domicilio.CodigoPostal)
                    gComercioExterioResApJudBorra("CURPR") = Funciones.sqlEscape(Co.Receptor.Curp)
                    gComercioExterioResApJudBorra("NumRegIdTrib") = Funciones.sqlEscape(Co.Receptor.NumRegIdTrib)
                    gComercioExterioResApJudBorra("R_Domicilio_Calle") = Funciones.sqlEscape(Co.Receptor.Domicilio.Calle)
                    gComercioExterioResApJudBorra("R_Domicilio_NumeroExterior") = Funciones.sqlEscape(Co.Receptor.Domicilio.NumeroExterior)
                    gComercioExterioResApJudBorra("R_Domicilio_NumeroInterior") = Funciones.sqlEscape(Co.Receptor.Domicilio.NumeroInterior)
                    gComercioExterioResApJudBorra("R_Domicilio_Colonia") = Funciones.sqlEscape(Co.Receptor.Domicilio.Colonia)
                    gComercioExterioResApJudBorra("R_Domicilio_Localidad") = Funciones.sqlEscape(Co.Receptor.Domicilio.Localidad)
                    gComercioExterioResApJudBorra("R_Domicilio_Referencia") = Funciones.sqlEscape(Co.Receptor.Domicilio.Referencia)
                    gComercioExterioResApJudBorra("R_Domicilio_Municipio") = Funciones.sqlEscape(Co.Receptor.Domicilio.Municipio)
                    gComercioExterioResApJudBorra("R_Domicilio_Estado") = Funciones.sqlEscape(Co.Receptor.Domicilio.Estado)
                    gComercioExterioResApJudBorra("R_Domicilio_Pais") = Funciones.sqlEscape(Co.Receptor.Domicilio.Pais)
                    gComercioExterioResApJudBorra("R_Domicilio_CodigoPostal") = Funciones.sqlEscape(Co.Receptor.Domicilio.CodigoPostal)
                    gComercioExterioResApJudBorra("CURP_DES") = Funciones.sqlEscape(Co.Destinatario.Curp)
                    gComercioExterioResApJudBorra("NumRegIdTrib_DES") = Funciones.sqlEscape(Co.Destinatario.NumRegIdTrib)
                    gComercioExterioResApJudBorra("RFC_DES") = Funciones.sqlEscape(Co.Destinatario.Rfc)
                    gComercioExterioResApJudBorra("Nombre_DES") = Funciones.sqlEscape(Co.Destinatario.Nombre)
                    gComercioExterioResApJudBorra("Domicilio_Calle_DES") = Funciones.sqlEscape(Co.Destinatario.Domicilio.Calle)
                    gComercioExterioResApJudBorra("Domicilio_NumeroExterior_DES") = Funciones.sqlEscape(Co.Destinatario.Domicilio.NumeroExterior)
                    gComercioExterioResApJudBorra("Domicilio_NumeroInterior_DES") = Funciones.sqlEscape(Co.Destinatario.Domicilio.NumeroInterior)
                    gComercioExterioResApJudBorra("Domicilio_Colonia_DES") = Funciones.sqlEscape(Co.Destinatario.Domicilio.Colonia)
                    gComercioExterioResApJudBorra("Domicilio_Localidad_DES") = Funciones.sqlEscape(Co.Destinatario.Domicilio.Localidad)
                    gComercioExterioResApJudBorra("Domicilio_Referencia_DES") = Funciones.sqlEscape(Co.Destinatario.Domicilio.Referencia)
                    gComercioExterioResApJudBorra("Domicilio_Municipio_DES") = Funciones.sqlEscape(Co.Destinatario.Domicilio.Municipio)
                    gComercioExterioResApJudBorra("Domicilio_Estado_DES") = Funciones.sqlEscape(Co.Destinatario.Domicilio.Estado)
                    gComercioExterioResApJudBorra("Domicilio_Pais_DES") = Funciones.sqlEscape(Co.Destinatario.Domicilio.Pais)
                    gComercioExterioResApJudBorra("Domicilio_CodigoPostal_DES") = Funciones.sqlEscape(Co.Destinatario.Domicilio.CodigoPostal)
                    BooksList.Find(Function(x) x.TableName = "gOpComercioExterior").DataContent.Rows.Add(gComercioExterioResApJudBorra)
                    IdComercioExterior += 1
                    'MERCANCÍA
                    For Each Mct As CLS_Mercancia In Co.Mercancias
                        ' Co.Mercancias must be a list, possibly empty. Each good takes
                        ' IdComercioExteriorMercancia and points to its complement through
                        ' IdComercioExterior - 1; for example, a complement numbered 4 leaves the
                        ' counter at 5, and its goods store 4.
                        Dim gOpComercioExtiorMercanciasrow = BooksList.Find(Function(x) x.TableName = "gOpComercioExtiorMercancias").DataContent.NewRow()
                        gOpComercioExtiorMercanciasrow("gOpComercioExtiorMercancias_Id") = IdComercioExteriorMercancia
                        gOpComercioExtiorMercanciasrow("gOpComercioExterior_Id") = IdComercioExterior - 1
                        gOpComercioExtiorMercanciasrow("gComprobante_ID") = 0
                        gOpComercioExtiorMercanciasrow("FchUltimaModificacion") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
                        gOpComercioExtiorMercanciasrow("Iniciales") = gUsuario.Iniciales
                        gOpComercioExtiorMercanciasrow("BorradoLogico") = 0
                        gOpComercioExtiorMercanciasrow("IdRegistroMinetra") = 0
                        gOpComercioExtiorMercanciasrow("Activo") = 1
                        gOpComercioExtiorMercanciasrow("NoIdentificacion") = Funciones.sqlEscape(Mct.NoIdentificacion)
                        gOpComercioExtiorMercanciasrow("FraccionArancelaria") = Funciones.sqlEscape(Mct.FraccionArancelaria)
                        gOpComercioExtiorMercanciasrow("UnidadAduana") = Funciones.sqlEscape(Mct.UnidadAduana)
                        ' Customs quantity, unit value and dollar value are copied as values,
                        ' without escaping.
                        gOpComercioExtiorMercanciasrow("CantidadAduana") = Mct.CantidadAduana
                        gOpComercioExtiorMercanciasrow("ValorUnitarioAduana") = Mct.ValorUnitarioAduana
                        gOpComercioExtiorMercanciasrow("ValorDolares") = Mct.ValorDolares
                        BooksList.Find(Function(x) x.TableName = "gOpComercioExtiorMercancias").DataContent.Rows.Add(gOpComercioExtiorMercanciasrow)

                        IdComercioExteriorMercancia += 1

                        'Descripciones específicas de Comercio exterior
                        For Each mde As CLS_DescripcionEspecifica In Mct.DescripcionesEspecificas
                            ' Each specific description takes IdMercanciaDescripcionEspecifica and
                            ' points to the good just added through IdComercioExteriorMercancia -
                            ' 1. This works because that counter was advanced right after the
                            ' good's row. Mct.DescripcionesEspecificas must be a list, possibly
                            ' empty.
                            Dim gOpComercioExterioMercanciaDescripcionrow = BooksList.Find(Function(x) x.TableName = "gOpComercioExterioMercanciaDescripcion").DataContent.NewRow()
                            gOpComercioExterioMercanciaDescripcionrow("gOpComerExtMercDescripcion_Id") = IdMercanciaDescripcionEspecifica
                            gOpComercioExterioMercanciaDescripcionrow("gOpComerExtMercancia_Id") = IdComercioExteriorMercancia - 1
                            gOpComercioExterioMercanciaDescripcionrow("gComprobante_ID") = 0
                            gOpComercioExterioMercanciaDescripcionrow("FchUltimaModificacion") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
                            gOpComercioExterioMercanciaDescripcionrow("Iniciales") = gUsuario.Iniciales
                            gOpComercioExterioMercanciaDescripcionrow("BorradoLogico") = 0
                            gOpComercioExterioMercanciaDescripcionrow("IdRegistroMinetra") = 0
                            gOpComercioExterioMercanciaDescripcionrow("Activo") = 1
                            gOpComercioExterioMercanciaDescripcionrow("Marca") = Funciones.sqlEscape(mde.Marca)
                            gOpComercioExterioMercanciaDescripcionrow("Modelo") = Funciones.sqlEscape(mde.Modelo)
                            gOpComercioExterioMercanciaDescripcionrow("SubModelo") = Funciones.sqlEscape(mde.SubModelo)
                            gOpComercioExterioMercanciaDescripcionrow("NumeroSerie") = Funciones.sqlEscape(mde.NumeroSerie)
                            BooksList.Find(Function(x) x.TableName = "gOpComercioExterioMercanciaDescripcion").DataContent.Rows.Add(gOpComercioExterioMercanciaDescripcionrow)
                            IdMercanciaDescripcionEspecifica += 1
                        Next
                    Next
                Next
            End If

            ' The order-number addenda row is written only when an addenda object is passed and
            ' its numOrden is not empty. numOrden and UUID are stored without escaping, and
            ' IdAddendanumOrden advances once per written row.
            If AddendanumOrden IsNot Nothing AndAlso Not String.IsNullOrEmpty(AddendanumOrden.numOrden) Then
                Dim DtaddendaNumOrden = BooksList.Find(Function(x) x.TableName = "gOpAddendanumOrden").DataContent.NewRow()
                DtaddendaNumOrden("gOpAddendanumOrden_ID") = IdAddendanumOrden
                DtaddendaNumOrden("gComprobante_ID") = 0
                DtaddendaNumOrden("FchUltimaModificacion") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
                DtaddendaNumOrden("Iniciales") = gUsuario.Iniciales
                DtaddendaNumOrden("BorradoLogico") = 0
                DtaddendaNumOrden("IdRegistroMinetra") = 0
                DtaddendaNumOrden("Activo") = 1
                DtaddendaNumOrden("No_Orden") = AddendanumOrden.numOrden
                DtaddendaNumOrden("UUID") = AddendanumOrden.UUID

                BooksList.Find(Function(x) x.TableName = "gOpAddendanumOrden").DataContent.Rows.Add(DtaddendaNumOrden)
                IdAddendanumOrden += 1
            End If

            ' The voucher header is written only when ValesDeDespensa is passed and its Detalle
            ' has at least one entry. Detalle itself is not checked for Nothing, so it must exist
            ' whenever the object is passed.
            If ValesDeDespensa IsNot Nothing AndAlso ValesDeDespensa.Detalle.Count > 0 Then
                Dim DtValesDeDespensa = BooksList.Find(Function(x) x.TableName = "gOpValesDeDespensa").DataContent.NewRow()
                DtValesDeDespensa("gOpValesDeDespensa_ID") = IdValesDeDespensa
                DtValesDeDespensa("gComprobante_ID") = 0
                DtValesDeDespensa("FchUltimaModificacion") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
                DtValesDeDespensa("Iniciales") = gUsuario.Iniciales
                DtValesDeDespensa("BorradoLogico") = 0
                DtValesDeDespensa("IdRegistroMinetra") = 0
                DtValesDeDespensa("Activo") = 1
                DtValesDeDespensa("Version") = ValesDeDespensa.version
                DtValesDeDespensa("TipoOperacion") = ValesDeDespensa.tipoOperacion
                DtValesDeDespensa("RegistroPatronal") = ValesDeDespensa.registroPatronal
                DtValesDeDespensa("NumeroDeCuenta") = ValesDeDespensa.numeroDeCuenta
                DtValesDeDespensa("Total") = ValesDeDespensa.total
                DtValesDeDespensa("UUID") = ValesDeDespensa.UUID

                BooksList.Find(Function(x) x.TableName = "gOpValesDeDespensa").DataContent.Rows.Add(DtValesDeDespensa)

                ' The header counter advances before the detail loop, so each detail row links
                ' back with IdValesDeDespensa - 1.
                IdValesDeDespensa += 1

                For Each DT As CLS_ValesDeDespensaDET_Info In ValesDeDespensa.Detalle
                    Dim DTDetalle = BooksList.Find(Function(x) x.TableName = "gOpValesDeDespensaDET").DataContent.NewRow()
                    DTDetalle("gOpValesDeDespensaDET_ID") = IdValesDeDespensaDET
                    ' Example: with IdValesDeDespensa at 3, the header row gets 3, the counter
                    ' becomes 4, and every detail row of this voucher stores 3.
                    ' IdValesDeDespensaDET numbers the detail rows one by one.
                    DTDetalle("gOpValesDeDespensa_ID") = IdValesDeDespensa - 1
                    DTDetalle("gComprobante_ID") = 0
                    DTDetalle("FchUltimaModificacion") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
                    DTDetalle("Iniciales") = gUsuario.Iniciales
                    DTDetalle("Activo") = 1
                    DTDetalle("Identificador") = Funciones.sqlEscape(DT.identificador)
                    ' Date and amount are copied as values; the identifying text fields are
                    ' escaped but not limited.
                    DTDetalle("Fecha") = DT.fecha
                    DTDetalle("Rfc") = Funciones.sqlEscape(DT.rfc)
                    DTDetalle("Curp") = Funciones.sqlEscape(DT.curp)
                    DTDetalle("Nombre") = Funciones.sqlEscape(DT.nombre)
                    DTDetalle("NumSeguridadSocial") = Funciones.sqlEscape(DT.numSeguridadSocial)
                    DTDetalle("Importe") = DT.importe

                    BooksList.Find(Function(x) x.TableName = "gOpValesDeDespensaDET").DataContent.Rows.Add(DTDetalle)
                    IdValesDeDespensaDET += 1
                Next


            End If

            ' IdMaestra and IdComprobante advance only here, after every table has been filled, so
            ' all rows of this document share one master number and one comprobante number. After
            ' an exception, these two stay put while inner counters may already have moved. The
            ' next call then reuses the same master and comprobante numbers.
            IdMaestra += 1
            IdComprobante += 1

            ' An empty string is the success signal the caller checks.
            Return String.Empty
        Catch ex As Exception
            ' The exception message is returned instead of rethrown. Rows and counters already
            ' changed before the failure are not rolled back.
            Return ex.Message
        End Try
    End Function

End Class

End Namespace

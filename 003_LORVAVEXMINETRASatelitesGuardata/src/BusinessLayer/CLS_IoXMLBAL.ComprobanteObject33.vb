' Builds CLS_gComprobanteInfo records, which hold header values plus a list of line details with
' their taxes, either from a CFDI 3.3 invoice's XML or from a master record. The instance overload
' first reads the invoice file and runs the text through RemoveAddendaNode and
' RemoveComplementosNode. It then takes header values from the deserialized Comprobante object,
' and the stamp fields, concepts and nested tax rows from a DataSet inferred from the same text.
' The shared string overload parses the XML, saves it to a temporary file, passes that path and
' the document's version attribute to another overload, and deletes the file afterward. The
' master-record overload needs no XML and produces one summary detail line.
Imports System.Data.OleDb
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports MinetraCore
Imports CFDLib
Imports CFDLib.Comun
Imports CFDLib.CFDv32
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_3
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports ThoughtWorks.QRCode.Codec
Imports MinetraLogic
Imports Ionic.Zip

Namespace BusinessLayer

    Partial Public Class CLS_IoXMLBAL

        ''' <summary>
        ''' Relies on two sources that must describe the same invoice: the caller's already
        ''' deserialized Comprobante and the file at FullFileName. The result is the
        ''' gComprobanteInfo passed in, filled in place, or a new one if Nothing was passed.
        ''' Properties that no branch reaches, such as Iva when there are no transfers or Detalle
        ''' when there is no concept table, keep whatever value the caller's object already had.
        ''' </summary>
        Public Overloads Function CreategComprobanteObject3_3(ByVal gComprobanteInfo As CLS_gComprobanteInfo _
                                            , ByVal Comprobante As cfdv3_3.Comprobante _
                                            , ByVal FullFileName As String) As CLS_gComprobanteInfo
            Try
                Dim ComprobanteInfo As New CLS_ComprobanteInfo()
                ' Two text substitutions are applied to the raw file contents before any parsing,
                ' so the DataSet read below works on the altered text and not on the file as
                ' stored.
                ComprobanteInfo.CFDXML = ReadTextFile(FullFileName, Nothing).Replace(s.a(538289984), s.a(538290043)).Replace(s.a(538290035), s.a(538290028))
                ' The StringReader is created only after both removal helpers have received
                ' ComprobanteInfo, so it wraps whatever CFDXML they leave behind. Reordering these
                ' steps would feed the DataSet the unreduced text.
                RemoveAddendaNode(ComprobanteInfo)
                Dim CLS_IoXMLBAL As New CLS_IoXMLBAL()
                CLS_IoXMLBAL.RemoveComplementosNode(ComprobanteInfo)
                Dim StringReader As New StringReader(ComprobanteInfo.CFDXML)
                If gComprobanteInfo Is Nothing Then
                    gComprobanteInfo = New CLS_gComprobanteInfo()
                End If


                Dim mydataset As New DataSet()
                ' DataSet.ReadXml infers a table per repeated element and links nested elements to
                ' their parents through generated key columns. The tax lookups further down follow
                ' those links.
                Try
                    mydataset = New DataSet()
                    mydataset.ReadXml(StringReader)
                Catch ex As Exception
                    ' The retry needs a new StringReader because the first one has already been
                    ' consumed by the failed read. A fresh DataSet is used so that no partially
                    ' inferred tables carry over. The shared field cont is reset, and the
                    ' Tables_CollectionChanging handler is attached before the second read, so it
                    ' sees every table the read adds.
                    cont = 0
                    StringReader = New StringReader(ComprobanteInfo.CFDXML)
                    mydataset = New DataSet()
                    AddHandler mydataset.Tables.CollectionChanging, AddressOf Tables_CollectionChanging
                    mydataset.ReadXml(StringReader)
                End Try


                Comprobante.Serie = CType(IIf(ComprobanteInfo IsNot Nothing, Comprobante.Serie, String.Empty), String)

                If gComprobanteInfo Is Nothing Then
                    gComprobanteInfo = New CLS_gComprobanteInfo()
                End If

                With gComprobanteInfo
                    .CondicionesDePago = Comprobante.CondicionesDePago
                    .Descuento = Convert.ToDouble(Comprobante.Descuento)
                    .EmisorRazonSocial = Comprobante.Emisor.Nombre
                    .EmisorRFC = Comprobante.Emisor.Rfc
                    .InvoiceDate = Comprobante.Fecha
                    ' Stamp values come from row 0 of a single DataSet table. If that table is
                    ' absent or empty, the lookup throws, and the outer handler rethrows the
                    ' error.
                    .FechaTimbrado = mydataset.Tables(s.a(538312608)).Rows(0)(s.a(538311886)).ToString()
                    .Folio = Comprobante.Folio
                    .FormaDePago = Comprobante.FormaPago
                    .IdgMaestra = 0

                    ' Only the first transfer's Importe becomes Iva. With two transfers of 160 and
                    ' 8, Iva is 160, and the 8 is not added.
                    If Comprobante.Impuestos.Traslados.Count > 0 Then
                        .Iva = Convert.ToDouble(Comprobante.Impuestos.Traslados(0).Importe)
                    End If

                    .NoCertificadoSAT = mydataset.Tables(s.a(538312608)).Rows(0)(s.a(538294799)).ToString()
                    .Confirmacion = Comprobante.Confirmacion

                    .CfdiRelacionadoTipoRelacion = Comprobante.CfdiRelacionados.TipoRelacion

                    ' When there are no related CFDIs, Count is 0, the loop is skipped, and
                    ' CfdiRelacionadoUUID keeps its previous value instead of being cleared.
                    Dim Count As Integer = Comprobante.CfdiRelacionados.CfdiRelacionado.Count

                    If Count > 0 Then

                        Dim CfdiRelacionadoUUID As String = String.Empty
                        Dim Index As Integer = 0
                        While Index <= Count - 1
                            ' Each UUID has one substring removed and is followed by a separator,
                            ' except the last. For three related UUIDs A, B and C, the result is
                            ' A, separator, B, separator, C, with no trailing separator.
                            CfdiRelacionadoUUID += Comprobante.CfdiRelacionados.CfdiRelacionado(Index).UUID.Replace(s.a(538294328), String.Empty) + IIf(Index < Count - 1, s.a(538305714), String.Empty)
                            Index += 1
                        End While

                        .CfdiRelacionadoUUID = CfdiRelacionadoUUID

                    End If
                    .ReceptorRazonSocial = Comprobante.Receptor.Nombre
                    .ReceptorRFC = Comprobante.Receptor.Rfc
                    .ReceptorResidenciafiscal = Comprobante.Receptor.ResidenciaFiscal
                    .ReceptorNumregidtrib = Comprobante.Receptor.NumRegIdTrib
                    .ReceptorUsoCFDI = Comprobante.Receptor.UsoCFDI
                    .SelloCFD = mydataset.Tables(s.a(538312608)).Rows(0)(s.a(538295034)).ToString()
                    .SelloSAT = mydataset.Tables(s.a(538312608)).Rows(0)(s.a(538295019)).ToString()
                    .Serie = Comprobante.Serie
                    .Subtotal = Convert.ToDouble(Comprobante.SubTotal)
                    .Total = Convert.ToDouble(Comprobante.Total)
                    .UUID = mydataset.Tables(s.a(538312608)).Rows(0)(s.a(538297737)).ToString()

                    ' Details are built only when the concept table exists. A document without it
                    ' returns the header alone.
                    If mydataset.Tables.Contains(s.a(538312553)) Then
                        Dim listaDetalle As New List(Of CLS_gComprobanteDetalleInfo)()
                        For Each DetalleRow As DataRow In mydataset.Tables(s.a(538312553)).Rows
                            Dim gComprobanteDetalleInfo As New CLS_gComprobanteDetalleInfo()
                            ' contiene.ToString() gives "True" or "False", and VB converts that
                            ' text back to a Boolean for the If. Each field is therefore copied
                            ' only when its column was inferred, because optional attributes
                            ' missing from every concept produce no column.
                            Dim contiene As Boolean = mydataset.Tables(s.a(538312553)).Columns.Contains(s.a(538294587))
                            If contiene.ToString() Then
                                gComprobanteDetalleInfo.NoIdentificacion = DetalleRow(s.a(538294587)).ToString()
                            End If
                            contiene = mydataset.Tables(s.a(538312553)).Columns.Contains(s.a(538294560))
                            If contiene.ToString() Then
                                ' CDbl parses the text with the current culture. An empty value
                                ' here makes the conversion throw, and the outer handler rethrows
                                ' it.
                                gComprobanteDetalleInfo.Cantidad = CDbl(DetalleRow(s.a(538294560)).ToString())
                            End If
                            contiene = mydataset.Tables(s.a(538312553)).Columns.Contains(s.a(538294609))
                            If contiene.ToString() Then
                                gComprobanteDetalleInfo.Descripcion = DetalleRow(s.a(538294609)).ToString()
                            End If
                            contiene = mydataset.Tables(s.a(538312553)).Columns.Contains(s.a(538294595))
                            If contiene.ToString() Then
                                gComprobanteDetalleInfo.Importe = CDbl(DetalleRow(s.a(538294595)).ToString())
                            End If
                            contiene = mydataset.Tables(s.a(538312553)).Columns.Contains(s.a(538294641))
                            If contiene.ToString() Then
                                gComprobanteDetalleInfo.Unidad = DetalleRow(s.a(538294641)).ToString()
                            End If
                            contiene = mydataset.Tables(s.a(538312553)).Columns.Contains(s.a(538294636))
                            If contiene.ToString() Then
                                gComprobanteDetalleInfo.valorUnitario = CDbl(DetalleRow(s.a(538294636)).ToString())
                            End If

                            contiene = mydataset.Tables(s.a(538312553)).Columns.Contains(s.a(538310797))
                            If contiene.ToString() Then
                                gComprobanteDetalleInfo.ClaveProdServ = DetalleRow(s.a(538310797)).ToString()
                            End If

                            contiene = mydataset.Tables(s.a(538312553)).Columns.Contains(s.a(538312550))
                            If contiene.ToString() Then
                                gComprobanteDetalleInfo.ClaveUnidad = DetalleRow(s.a(538312550)).ToString()
                            End If

                            contiene = mydataset.Tables(s.a(538312553)).Columns.Contains(s.a(538312502))
                            If contiene.ToString() Then
                                ' An empty discount attribute is read as 0 rather than failing the
                                ' conversion. Any other text must parse as a Decimal.
                                gComprobanteDetalleInfo.DescuentoC = CDec(IIf(DetalleRow(s.a(538312502)).ToString() = String.Empty, 0, DetalleRow(s.a(538312502)).ToString()))
                            End If

                            ' The tax tables are checked again for every concept row. A concept
                            ' gets tax data only if the tax table has rows and its key column
                            ' exists.
                            If Not (mydataset) Is Nothing AndAlso mydataset.Tables.Contains(s.a(538304977)) AndAlso mydataset.Tables(s.a(538304977)).Rows.Count > 0 Then
                                Dim taxDT As DataTable = mydataset.Tables(s.a(538304977))
                                If taxDT.Columns.Contains(s.a(538312584)) Then
                                    ' The filter expression is built from a format string and the
                                    ' concept row's key column. It selects only the tax rows
                                    ' nested under this concept.
                                    Dim dra As DataRow() = taxDT.Select(String.Format(s.a(538294320), DetalleRow(s.a(538312584)).ToString()))
                                    If Not (dra) Is Nothing AndAlso dra.Length > 0 Then
                                        Dim listaImpuestos4Producto As New List(Of CLS_ImpuestoProducto_Info)()
                                        For Each draxImpuesto As DataRow In dra
                                            If Not (mydataset) Is Nothing AndAlso mydataset.Tables.Contains(s.a(538304612)) AndAlso mydataset.Tables(s.a(538304612)).Rows.Count > 0 Then
                                                ' The same format string is used for the transfer
                                                ' lookup and the withholding lookup. In both cases
                                                ' the filter is keyed by the tax row's link column,
                                                ' so each lookup descends one more level of nesting.
                                                Dim draTras As DataRow() = mydataset.Tables(s.a(538304612)).Select(String.Format(s.a(538294310), draxImpuesto(s.a(538304561)).ToString()))
                                                If Not (draTras) Is Nothing AndAlso draTras.Length > 0 Then
                                                    For Each draxTrsSinFctr As DataRow In draTras
                                                        ' Each container row is resolved to its individual
                                                        ' transfer rows through the container's own key
                                                        ' column. Only those inner rows carry the base, tax
                                                        ' code, factor type, rate and amount.
                                                        Dim draTrFact As DataRow() = mydataset.Tables(s.a(538304660)).Select(String.Format(s.a(538294351), draxTrsSinFctr(s.a(538304645)).ToString()))
                                                        If Not (draTrFact) Is Nothing AndAlso draTrFact.Length > 0 Then
                                                            For Each drTrFct As DataRow In draTrFact
                                                                ' These flat Tras_ properties are overwritten by
                                                                ' every transfer row visited. When a concept has
                                                                ' several transfers, the values of the last one
                                                                ' remain. The complete set is kept in
                                                                ' listaImpuestos4Producto.
                                                                If Not IsDBNull(drTrFct(s.a(538312631))) Then
                                                                    ' DBNull is skipped and an empty string becomes 0.
                                                                    ' Text such as "100.00" is stored as 100.00D.
                                                                    gComprobanteDetalleInfo.Tras_Base = CDec(If(drTrFct(s.a(538312631)).ToString() = String.Empty, 0, drTrFct(s.a(538312631)).ToString()))
                                                                End If
                                                                If Not IsDBNull(drTrFct(s.a(538304633))) Then
                                                                    gComprobanteDetalleInfo.Tras_Impuesto = drTrFct(s.a(538304633)).ToString()
                                                                End If
                                                                If Not IsDBNull(drTrFct(s.a(538304694))) Then
                                                                    gComprobanteDetalleInfo.Tras_TipoFactor = drTrFct(s.a(538304694)).ToString()
                                                                End If
                                                                ' The rate is copied only when the rate-related
                                                                ' column was inferred. Fixed-amount transfers may
                                                                ' carry no rate attribute at all.
                                                                If mydataset.Tables(s.a(538304660)).Columns.Contains(s.a(538294767)) Then
                                                                    If Not IsDBNull(drTrFct(s.a(538304729))) Then
                                                                        gComprobanteDetalleInfo.Tras_TasaoCuota = CDec(If(drTrFct(s.a(538304729)).ToString() = String.Empty, 0, drTrFct(s.a(538304729)).ToString()))
                                                                    End If
                                                                End If
                                                                If mydataset.Tables(s.a(538304660)).Columns.Contains(s.a(538304630)) Then
                                                                    If Not IsDBNull(drTrFct(s.a(538304630))) Then
                                                                        gComprobanteDetalleInfo.Tras_Importe = CDec(If(drTrFct(s.a(538304630)).ToString() = String.Empty, 0, drTrFct(s.a(538304630)).ToString()))
                                                                        If Not IsDBNull(drTrFct(s.a(538304633))) Then
                                                                            ' The tax code decides which summary property
                                                                            ' receives the amount. Two code values route it to
                                                                            ' Tras_Iva and two others to Tras_IEPS. Any other
                                                                            ' code still sets Tras_Importe but neither summary.
                                                                            Select Case drTrFct(s.a(538304633))
                                                                                Case s.a(538312106), s.a(538284441)
                                                                                    ' The DBNull test in IIf always holds here because
                                                                                    ' the enclosing If already excluded DBNull. CDec
                                                                                    ' then converts the raw column value.
                                                                                    gComprobanteDetalleInfo.Tras_Iva = CDec(IIf(Not IsDBNull(drTrFct(s.a(538304630))), drTrFct(s.a(538304630)), 0))
                                                                                Case s.a(538295119), s.a(538295161)
                                                                                    gComprobanteDetalleInfo.Tras_IEPS = CDec(IIf(Not IsDBNull(drTrFct(s.a(538304630))), drTrFct(s.a(538304630)), 0))
                                                                            End Select
                                                                        End If
                                                                    End If
                                                                End If
                                                                ' One CLS_ImpuestoProducto_Info is added for every
                                                                ' transfer row, whatever its tax code. A concept
                                                                ' with both a VAT and an IEPS transfer therefore
                                                                ' gets two list entries.
                                                                Dim impuesto As New CLS_ImpuestoProducto_Info()
                                                                With impuesto
                                                                    If Not IsDBNull(drTrFct(s.a(538312631))) Then
                                                                        .[Base] = If((drTrFct(s.a(538312631)) Is DBNull.Value), Convert.ToDecimal(0), Convert.ToDecimal(drTrFct(s.a(538312631)).ToString()))
                                                                    End If
                                                                    If mydataset.Tables(s.a(538304660)).Columns.Contains(s.a(538304630)) Then
                                                                        If Not IsDBNull(drTrFct(s.a(538304630))) Then
                                                                            .Importe = If((drTrFct(s.a(538304630)) Is DBNull.Value), Convert.ToDecimal(0), Convert.ToDecimal(drTrFct(s.a(538304630)).ToString()))
                                                                        End If
                                                                    End If
                                                                    If Not IsDBNull(drTrFct(s.a(538304633))) Then
                                                                        .Impuesto = If((drTrFct(s.a(538304633)) Is DBNull.Value), String.Empty, drTrFct(s.a(538304633)).ToString())
                                                                    End If
                                                                    If mydataset.Tables(s.a(538304660)).Columns.Contains(s.a(538304729)) Then
                                                                        If Not IsDBNull(drTrFct(s.a(538304729))) Then
                                                                            .TasaOCuota = If((drTrFct(s.a(538304729)) Is DBNull.Value), Convert.ToDecimal(0), Convert.ToDecimal(drTrFct(s.a(538304729)).ToString()))
                                                                        End If
                                                                    End If

                                                                    ' Tipo is set to the same string used as the
                                                                    ' transfer table's name. This tag separates these
                                                                    ' entries from the withholding entries added to the
                                                                    ' same list below.
                                                                    .Tipo = s.a(538304660)

                                                                    If Not IsDBNull(drTrFct(s.a(538304694))) Then
                                                                        .TipoFactor = If((drTrFct(s.a(538304694)) Is DBNull.Value), String.Empty, drTrFct(s.a(538304694)).ToString())
                                                                    End If
                                                                End With
                                                                listaImpuestos4Producto.Add(impuesto)
                                                            Next
                                                        End If
                                                    Next
                                                End If
                                            End If
                                            ' Withholdings are processed after transfers for the
                                            ' same tax row, so in the final list each tax row's
                                            ' transfers come before its withholdings.
                                            If Not (mydataset) Is Nothing AndAlso mydataset.Tables.Contains(s.a(538304527)) AndAlso mydataset.Tables(s.a(538304527)).Rows.Count > 0 Then
                                                Dim draRet As DataRow() = mydataset.Tables(s.a(538304527)).Select(String.Format(s.a(538294310), draxImpuesto(s.a(538304561)).ToString()))
                                                If Not (draRet) Is Nothing AndAlso draRet.Length > 0 Then
                                                    For Each draxRetSinFctr As DataRow In draRet
                                                        ' This follows the same two-step descent as the
                                                        ' transfers, but uses the withholding tables, their
                                                        ' own key column and their own filter format.
                                                        Dim draRetFact As DataRow() = mydataset.Tables(s.a(538304546)).Select(String.Format(s.a(538294388), draxRetSinFctr(s.a(538304594)).ToString()))
                                                        If Not (draRetFact) Is Nothing AndAlso draRetFact.Length > 0 Then
                                                            For Each drRetFct As DataRow In draRetFact
                                                                If Not IsDBNull(drRetFct(s.a(538312631))) Then
                                                                    ' As with transfers, the Ret_ summary properties
                                                                    ' keep the values of the last withholding row
                                                                    ' visited for this concept.
                                                                    gComprobanteDetalleInfo.Ret_Base = CDec(If(drRetFct(s.a(538312631)).ToString() = String.Empty, 0, drRetFct(s.a(538312631)).ToString()))
                                                                End If
                                                                If Not IsDBNull(drRetFct(s.a(538304633))) Then
                                                                    gComprobanteDetalleInfo.Ret_Impuesto = drRetFct(s.a(538304633)).ToString()
                                                                End If
                                                                If Not IsDBNull(drRetFct(s.a(538304694))) Then
                                                                    gComprobanteDetalleInfo.Ret_TipoFactor = drRetFct(s.a(538304694)).ToString()
                                                                End If
                                                                If mydataset.Tables(s.a(538304546)).Columns.Contains(s.a(538294767)) Then
                                                                    If Not IsDBNull(drRetFct(s.a(538294767))) Then
                                                                        gComprobanteDetalleInfo.Ret_TasaoCuota = CDec(If(drRetFct(s.a(538294767)).ToString() = String.Empty, 0, drRetFct(s.a(538294767)).ToString()))
                                                                    End If
                                                                End If
                                                                If mydataset.Tables(s.a(538304546)).Columns.Contains(s.a(538304630)) Then
                                                                    If Not IsDBNull(drRetFct(s.a(538304630))) Then
                                                                        gComprobanteDetalleInfo.Ret_Importe = CDec(If(drRetFct(s.a(538304630)).ToString() = String.Empty, 0, drRetFct(s.a(538304630)).ToString()))
                                                                    End If
                                                                End If

                                                                ' One list entry is added per withholding row, with
                                                                ' the same field mapping as the transfer entries.
                                                                Dim impuesto As New CLS_ImpuestoProducto_Info()
                                                                With impuesto
                                                                    If Not IsDBNull(drRetFct(s.a(538312631))) Then
                                                                        .[Base] = If((drRetFct(s.a(538312631)) Is DBNull.Value), Convert.ToDecimal(0), Convert.ToDecimal(drRetFct(s.a(538312631)).ToString()))
                                                                    End If
                                                                    If mydataset.Tables(s.a(538304546)).Columns.Contains(s.a(538304630)) Then
                                                                        If Not IsDBNull(drRetFct(s.a(538304630))) Then
                                                                            .Importe = If((drRetFct(s.a(538304630)) Is DBNull.Value), Convert.ToDecimal(0), Convert.ToDecimal(drRetFct(s.a(538304630)).ToString()))
                                                                        End If
                                                                    End If
                                                                    If Not IsDBNull(drRetFct(s.a(538304633))) Then
                                                                        .Impuesto = If((drRetFct(s.a(538304633)) Is DBNull.Value), String.Empty, drRetFct(s.a(538304633)).ToString())
                                                                    End If
                                                                    If mydataset.Tables(s.a(538304546)).Columns.Contains(s.a(538304729)) Then
                                                                        If Not IsDBNull(drRetFct(s.a(538304729))) Then
                                                                            .TasaOCuota = If((drRetFct(s.a(538304729)) Is DBNull.Value), Convert.ToDecimal(0), Convert.ToDecimal(drRetFct(s.a(538304729)).ToString()))
                                                                        End If
                                                                    End If
                                                                    ' Tipo carries the withholding table's name,
                                                                    ' matching the way transfer entries carry theirs.
                                                                    .Tipo = s.a(538304546)

                                                                    If Not IsDBNull(drRetFct(s.a(538304694))) Then
                                                                        .TipoFactor = If((drRetFct(s.a(538304694)) Is DBNull.Value), String.Empty, drRetFct(s.a(538304694)).ToString())
                                                                    End If

                                                                End With
                                                                listaImpuestos4Producto.Add(impuesto)
                                                            Next
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Next

                                        ' The list is assigned only when the concept matched at
                                        ' least one tax row. Otherwise Impuesto is left unset, not
                                        ' given an empty list.
                                        gComprobanteDetalleInfo.Impuesto = listaImpuestos4Producto
                                    End If
                                End If

                            End If
                            ' Every concept row yields exactly one detail, whether or not any tax
                            ' data was found for it. Detalle is then replaced with this new list.
                            listaDetalle.Add(gComprobanteDetalleInfo)
                        Next
                        .Detalle = listaDetalle
                    End If
                End With

                Return gComprobanteInfo
            Catch ex As Exception
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' LoadXml runs before any file is written, so malformed XML throws without creating a
        ''' temporary file. Each call creates its own file name under the current directory.
        ''' </summary>
        Public Shared Function CreategComprobanteObject(ByVal Id As Integer, ByVal xml As String) As CLS_gComprobanteInfo

            Dim xmlDoc As New XmlDocument()
            xmlDoc.LoadXml(xml)

            Dim FullFileName As String = Path.Combine(Directory.GetCurrentDirectory(), String.Format(s.a(538288337), Rnd()))

            Try
                ' Another overload reads the invoice from a path, so the parsed document is saved
                ' to disk first and then handed over as FullFileName.
                xmlDoc.Save(FullFileName)

                ' CFDI 3.2 and CFD 2.2 carry a lower-case "version"; 3.3 and later give an empty one here.
                Dim gComprobanteInfo As CLS_gComprobanteInfo = CreategComprobanteObject(FullFileName, Id, xmlDoc.DocumentElement.GetAttribute("version"))

                Return gComprobanteInfo
            Finally
                ' The Finally block deletes the temporary file on both success and failure. The
                ' File.Exists check covers the case where Save failed before the file was created.
                If File.Exists(FullFileName) Then File.Delete(FullFileName)
            End Try

        End Function

        ''' <summary>
        ''' Fills the record from a master record only. Descuento and Iva are forced to 0 because no
        ''' tax breakdown exists here. Serie, Folio and payment fields are left as they were in the
        ''' passed object.
        ''' </summary>
        Public Shared Function CreategComprobanteObject(ByVal gComprobanteInfo As CLS_gComprobanteInfo, ByVal gMaestraInfo As CLS_gMaestraInfo, ByVal Id As Integer) As CLS_gComprobanteInfo

            Try

                If gComprobanteInfo Is Nothing Then
                    gComprobanteInfo = New CLS_gComprobanteInfo()
                End If

                gComprobanteInfo.Descuento = 0
                gComprobanteInfo.EmisorRazonSocial = gMaestraInfo.RazonSocialEmisor
                gComprobanteInfo.EmisorRFC = gMaestraInfo.RFCEmisor
                gComprobanteInfo.InvoiceDate = gMaestraInfo.FechaFacturacion
                gComprobanteInfo.FechaTimbrado = gMaestraInfo.FechaTimbrado
                gComprobanteInfo.IdgMaestra = Id
                gComprobanteInfo.Iva = 0
                gComprobanteInfo.ReceptorRazonSocial = gMaestraInfo.RazonSocialReceptor
                gComprobanteInfo.ReceptorRFC = gMaestraInfo.RFCReceptor
                gComprobanteInfo.Subtotal = gMaestraInfo.Subtotal
                gComprobanteInfo.Total = gMaestraInfo.Total
                gComprobanteInfo.UUID = gMaestraInfo.uuid

                ' A single synthetic line represents the whole invoice. With a Subtotal of 1500,
                ' the line gets Cantidad 1, valorUnitario 1500 and Importe 1500, so quantity times
                ' unit price equals the amount.
                Dim gComprobanteDetalleInfo As New CLS_gComprobanteDetalleInfo()

                gComprobanteDetalleInfo.NoIdentificacion = s.a(538294431)
                gComprobanteDetalleInfo.Cantidad = 1
                gComprobanteDetalleInfo.Descripcion = s.a(538294408)
                gComprobanteDetalleInfo.Importe = gMaestraInfo.Subtotal
                gComprobanteDetalleInfo.Unidad = s.a(538294433)
                gComprobanteDetalleInfo.valorUnitario = gMaestraInfo.Subtotal

                ' The line is appended, not assigned, so an existing Detalle list keeps its
                ' entries. Calling this twice on the same object yields two summary lines.
                If gComprobanteInfo.Detalle Is Nothing Then
                    gComprobanteInfo.Detalle = New List(Of CLS_gComprobanteDetalleInfo)()
                End If

                gComprobanteInfo.Detalle.Add(gComprobanteDetalleInfo)

                Return gComprobanteInfo

            Catch ex As Exception
                Throw ex
            End Try

        End Function

    End Class

End Namespace

' Builds a CFDI 3.3 invoice summary from an XML file by reading it twice: once as cleaned text
' loaded into a DataSet, which supplies the TimbreFiscalDigital stamp values and the line items,
' and once as a typed cfdv3_3 Comprobante, which supplies the header, issuer, receiver, taxes and
' related documents. Both reads use the same FullFileName, and the results are merged into one
' CLS_gComprobanteInfo record that is linked to the caller's Id.
Option Explicit On


Namespace BusinessLayer

    Partial Public Class CLS_IoXMLBAL

        Public Overloads Shared Function CreategComprobanteObject3_3(ByVal gComprobanteInfo As EntityObjects.CLS_gComprobanteInfo, FullFileName As String, Id As Integer, Optional _ConnectionString As String = "") As EntityObjects.CLS_gComprobanteInfo
            Try

                ' An empty or missing connection string falls back to the system-wide configured
                ' one, so callers can omit the argument.
                If String.IsNullOrEmpty(_ConnectionString) Then
                    'LEE CONEXION CON ORIGEN EN LAS VARIABLES DE AMBIENTE
                    _ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
                End If

                Dim CFDXML = New EntityObjects.CLS_ComprobanteInfo
                With CFDXML
                    Dim lo_FacturacionDAL As New CLS_IoXMLBAL
                    lo_FacturacionDAL.ConnectionString = _ConnectionString
                    ' Line ends are removed and double spaces collapsed into single spaces before
                    ' the XML text is parsed.
                    .CFDXML = lo_FacturacionDAL.ReadTextFile(FullFileName, Nothing).Replace(GLOBAL_STRING_ENTITIES.STRING_EOL, "").Replace(GLOBAL_STRING_ENTITIES.WHITE_SPACE2, GLOBAL_STRING_ENTITIES.WHITE_SPACE)
                    ' Both node removals change CFDXML.CFDXML in place, so they must run before
                    ' the StringReader below captures the text.
                    lo_FacturacionDAL.RemoveAddendaNode(CFDXML)
                    lo_FacturacionDAL.RemoveComplementosNode(CFDXML)
                End With

                Dim sr = New System.IO.StringReader(CFDXML.CFDXML)

                If gComprobanteInfo Is Nothing Then
                    gComprobanteInfo = New EntityObjects.CLS_gComprobanteInfo
                End If

                Dim Comprobante As Object
                Dim ds = New DataSet
                ' DataSet.ReadXml turns each element name into a table, which is how the
                ' TimbreFiscalDigital values are found by name further down.
                ds.ReadXml(sr)

                ' The typed object is loaded straight from the file, not from the cleaned text, so
                ' it does not depend on the node removals above.
                Comprobante = EntityObjects.cfdv3_3.Comprobante.LoadFromFile(FullFileName)

                ' A missing CondicionesDePago becomes an empty string, so the target field never
                ' receives Nothing.
                If Comprobante.CondicionesDePago Is Nothing Then
                    Comprobante.CondicionesDePago = String.Empty
                End If

                If gComprobanteInfo Is Nothing Then
                    gComprobanteInfo = New EntityObjects.CLS_gComprobanteInfo
                End If

                With gComprobanteInfo

                    .CondicionesDePago = Comprobante.CondicionesDePago
                    .Descuento = Comprobante.Descuento
                    .EmisorRazonSocial = Comprobante.Emisor.Nombre
                    .EmisorRFC = Comprobante.Emisor.Rfc
                    .InvoiceDate = Comprobante.Fecha
                    ' Only the first TimbreFiscalDigital row is used; the same row also supplies
                    ' the certificate, both seals and the UUID.
                    .FechaTimbrado = CType(ds.Tables("TimbreFiscalDigital").Rows(0)("FechaTimbrado").ToString, Date)
                    .Folio = Comprobante.Folio
                    .FormaDePago = Comprobante.FormaPago
                    .IdgMaestra = Id
                    If Comprobante.Impuestos.Traslados.Count > 0 Then
                        For Each ImpuestoValue As EntityObjects.cfdv3_3.ComprobanteImpuestosTraslado In Comprobante.Impuestos.Traslados
                            Select Case ImpuestoValue.Impuesto
                                Case LORVAVEX.PROCNASA.GLOBAL.CONSTANT_ENTITIES.TAX_NAMES.TAX_IVA
                                    ' The amount is added to any Iva already on the object passed
                                    ' in, so a reused object keeps its earlier value; traslados
                                    ' with any other tax name are ignored.
                                    .Iva += System.Convert.ToDouble(ImpuestoValue.Importe)

                            End Select
                        Next
                    End If


                    .NoCertificadoSAT = ds.Tables("TimbreFiscalDigital").Rows(0)("NoCertificadoSAT").ToString
                    .Confirmacion = Comprobante.Confirmacion

                    .CfdiRelacionadoTipoRelacion = Comprobante.CfdiRelacionados.TipoRelacion

                    If Comprobante.CfdiRelacionados.CfdiRelacionado.Count > 0 Then

                        Dim new_UUID As String
                        Dim i As Integer
                        new_UUID = String.Empty
                        For i = 0 To Comprobante.CfdiRelacionados.CfdiRelacionado.Count - 1
                            ' The separator is only added between items, so the related UUIDs A
                            ' and B give A + "," + STRING_WHITE_SPACE + B, with nothing after the
                            ' last one.
                            new_UUID = new_UUID + (Comprobante.CfdiRelacionados.CfdiRelacionado(i).UUID + IIf(i < Comprobante.CfdiRelacionados.CfdiRelacionado.Count - 1, "," + CLS_IoXMLBAL.STRING_WHITE_SPACE, String.Empty))
                        Next
                        .CfdiRelacionadoUUID = new_UUID

                    End If

                    .ReceptorRazonSocial = Comprobante.Receptor.Nombre
                    .ReceptorRFC = Comprobante.Receptor.Rfc
                    .ReceptorResidenciafiscal = Comprobante.Receptor.ResidenciaFiscal
                    .ReceptorNumregidtrib = Comprobante.Receptor.NumRegIdTrib
                    .ReceptorUsoCFDI = Comprobante.Receptor.UsoCFDI
                    .SelloCFD = ds.Tables("TimbreFiscalDigital").Rows(0)("SelloCFD").ToString
                    .SelloSAT = ds.Tables("TimbreFiscalDigital").Rows(0)("SelloSAT").ToString
                    .Serie = Comprobante.Serie
                    .Subtotal = Comprobante.Subtotal
                    .Total = Comprobante.Total
                    .UUID = ds.Tables("TimbreFiscalDigital").Rows(0)("UUID").ToString
                    ' The line items come from the DataSet, not from the typed object.
                    .Detalle = GetConceptos3_3(ds)

                End With

                Return gComprobanteInfo
            Catch ex As Exception
                Throw ex
            End Try

        End Function

    End Class

End Namespace

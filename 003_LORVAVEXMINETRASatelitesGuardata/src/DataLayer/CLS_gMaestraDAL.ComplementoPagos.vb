' Reads a payment document file and turns it into a list of CLS_Pago objects, each carrying its
' related documents and its tax entries. The file text goes through two CLS_IoXMLBAL calls and is
' then parsed with DataSet.ReadXml, which flattens nested XML elements into separate tables.
' GetPagosG rebuilds the nesting by walking those tables and matching child rows to parent rows on
' shared key columns. The same file is also loaded separately as a cfdv3_3.Comprobante, only to
' read the issuer RFC. Every field copy is guarded by a column-existence check, so a missing
' column leaves the entity property at its default.
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace DataLayer
Partial Public Class CLS_gMaestraDAL

    ''' <summary>
    ''' Builds one CLS_Pago for each row of the outer payment table, in row order, and returns them.
    ''' If that table is missing or has no rows, the result is an empty list, not Nothing. FileName
    ''' is read twice, once as text and once by LoadFromFile, so both reads must see the same file.
    ''' </summary>
    Public Function GetPagosG(ByVal FileName As String) As List(Of EntityObjects.CLS_Pago)
        Dim RowSP As DataRow
        ' Reused by every column-existence check; each check overwrites it just before the guarded
        ' assignment that reads it.
        Dim IsValid As Boolean

        Dim CompPago As New EntityObjects.CLS_Pago
        Dim CompDBLL As New BusinessLayer.CLS_ComplementosPagosBAL
        Dim CB As New EntityObjects.CLS_ComprobanteInfo

        Dim Pagos As New List(Of EntityObjects.CLS_Pago)
        Dim DoctoRelacionado As New EntityObjects.CLS_DoctoRelacionado
        Dim DoctosRelacionados As New List(Of EntityObjects.CLS_DoctoRelacionado)
        Dim XMLBll As New BusinessLayer.CLS_IoXMLBAL
        ' CB carries the raw text through the following calls, and its CFDXML string is what the
        ' DataSet finally parses.
        CB.CFDXML = XMLBll.ReadTextFile(FileName, Nothing)

        ' These run before the StringReader is built, so whatever they change in CB.CFDXML is what
        ' ReadXml sees. Moving them after the reader is created would leave the DataSet parsing
        ' the text as it was first read.
        XMLBll.RemoveAddendaNode(CB)
        XMLBll.ConservarPagos(CB)

        Dim xmlSR As New System.IO.StringReader(CB.CFDXML)
        Dim xmlDS As New DataSet

        ' ReadXml infers a schema from the text: each kind of nested element becomes its own
        ' table, and parent and child rows are linked through generated id columns. The loops
        ' below depend on those shared columns to put rows back under their parents.
        xmlDS.ReadXml(xmlSR)
        ' Loaded straight from the file rather than from the altered CB.CFDXML, and used here only
        ' for the issuer RFC copied into each payment.
        Dim oComp As cfdv3_3.Comprobante = cfdv3_3.Comprobante.LoadFromFile(FileName)

        If xmlDS IsNot Nothing Then

            If xmlDS.Tables.Contains(Global.s.a(538305480)) Then
                If xmlDS.Tables(Global.s.a(538305480)).Rows.Count > 0 Then
                    ' Each iteration produces one payment entity, then scans the document and tax
                    ' tables for rows that belong to it.
                    For Each RowSP In xmlDS.Tables(Global.s.a(538305480)).Rows
                        Dim fPago As New EntityObjects.CLS_Pago
                        ' A fresh list for each payment, so related documents collected for one
                        ' payment are never attached to the next.
                        DoctosRelacionados = New List(Of EntityObjects.CLS_DoctoRelacionado)
                        'Complementos de Pagos
                        IsValid = xmlDS.Tables(Global.s.a(538305480)).Columns.Contains(Global.s.a(538305477))
                        ' IsValid.ToString yields "True" or "False", which the If converts back to
                        ' Boolean, so the property is set only when the column exists. A column
                        ' that exists but has no value in this row reads as DBNull, whose ToString
                        ' is an empty string.
                        If IsValid.ToString Then fPago.FechaPago = RowSP(Global.s.a(538305477)).ToString

                        IsValid = xmlDS.Tables(Global.s.a(538305480)).Columns.Contains(Global.s.a(538305525))
                        If IsValid.ToString Then fPago.FormaDePagoP = RowSP(Global.s.a(538305525)).ToString

                        IsValid = xmlDS.Tables(Global.s.a(538305480)).Columns.Contains(Global.s.a(538305510))
                        If IsValid.ToString Then fPago.MonedaP = RowSP(Global.s.a(538305510)).ToString

                        IsValid = xmlDS.Tables(Global.s.a(538305480)).Columns.Contains(Global.s.a(538305525))
                        ' This repeats the check and replaces the value set two steps earlier,
                        ' mapping an empty cell to 0. IIf returns Object, so the result is
                        ' converted to the property's type on assignment.
                        If IsValid.ToString Then fPago.FormaDePagoP = IIf(RowSP(Global.s.a(538305525)).ToString = String.Empty, 0, RowSP(Global.s.a(538305525)).ToString)

                        IsValid = xmlDS.Tables(Global.s.a(538305480)).Columns.Contains(Global.s.a(538305044))
                        ' Worked example: a cell "250.00" is passed on as that string, while an
                        ' empty or DBNull cell becomes 0. IIf evaluates both branches before
                        ' choosing, so the cell is read on either path.
                        If IsValid.ToString Then fPago.Monto = IIf(RowSP(Global.s.a(538305044)).ToString = String.Empty, 0, RowSP(Global.s.a(538305044)).ToString)

                        IsValid = xmlDS.Tables(Global.s.a(538305480)).Columns.Contains(Global.s.a(538305024))
                        If IsValid.ToString Then fPago.NumOperacion = RowSP(Global.s.a(538305024)).ToString

                        IsValid = xmlDS.Tables(Global.s.a(538305480)).Columns.Contains(Global.s.a(538305077))
                        If IsValid.ToString Then fPago.RfcEmisorCtaOrd = RowSP(Global.s.a(538305077)).ToString

                        IsValid = xmlDS.Tables(Global.s.a(538305480)).Columns.Contains(Global.s.a(538305115))
                        If IsValid.ToString Then fPago.NomBancoOrdExt = RowSP(Global.s.a(538305115)).ToString

                        IsValid = xmlDS.Tables(Global.s.a(538305480)).Columns.Contains(Global.s.a(538305102))
                        If IsValid.ToString Then fPago.CtaOrdenante = RowSP(Global.s.a(538305102)).ToString

                        IsValid = xmlDS.Tables(Global.s.a(538305480)).Columns.Contains(Global.s.a(538305139))
                        If IsValid.ToString Then fPago.RfcEmisorCtaBen = RowSP(Global.s.a(538305139)).ToString

                        IsValid = xmlDS.Tables(Global.s.a(538305480)).Columns.Contains(Global.s.a(538305177))
                        If IsValid.ToString Then fPago.CtaBeneficiario = RowSP(Global.s.a(538305177)).ToString

                        IsValid = xmlDS.Tables(Global.s.a(538305480)).Columns.Contains(Global.s.a(538305167))
                        If IsValid.ToString Then fPago.TipoCadPago = RowSP(Global.s.a(538305167)).ToString

                        IsValid = xmlDS.Tables(Global.s.a(538305480)).Columns.Contains(Global.s.a(538305201))
                        If IsValid.ToString Then fPago.CertPago = RowSP(Global.s.a(538305201)).ToString

                        IsValid = xmlDS.Tables(Global.s.a(538305480)).Columns.Contains(Global.s.a(538305198))
                        If IsValid.ToString Then fPago.CadPago = RowSP(Global.s.a(538305198)).ToString

                        IsValid = xmlDS.Tables(Global.s.a(538305480)).Columns.Contains(Global.s.a(538305244))
                        If IsValid.ToString Then fPago.SelloPago = RowSP(Global.s.a(538305244)).ToString
                        ' Every payment from the file gets the same RFC, taken from the Emisor of
                        ' the separately loaded comprobante.
                        fPago.RFC = oComp.Emisor.Rfc
                        If xmlDS IsNot Nothing Then
                            If xmlDS.Tables.Contains(Global.s.a(538305261)) Then
                                If xmlDS.Tables(Global.s.a(538305261)).Rows.Count > 0 Then

                                    ' After this loop the list is attached to the payment even
                                    ' when no row matched, which gives an empty Documentos list.
                                    ' If the table is absent or has no rows, Documentos is left
                                    ' untouched.
                                    For Each RowDocto As DataRow In xmlDS.Tables(Global.s.a(538305261)).Rows
                                        ' Only document rows whose linking column equals the
                                        ' current payment row's value belong to this payment. For
                                        ' example, with two payments keyed 0 and 1, document rows
                                        ' carrying 1 go to the second payment only.
                                        If RowDocto(Global.s.a(538304786)).ToString = RowSP(Global.s.a(538304786)).ToString Then
                                            DoctoRelacionado = New EntityObjects.CLS_DoctoRelacionado

                                            IsValid = xmlDS.Tables(Global.s.a(538305261)).Columns.Contains(Global.s.a(538304768))
                                            If IsValid.ToString Then DoctoRelacionado.IdDocumento = RowDocto(Global.s.a(538304768)).ToString

                                            IsValid = xmlDS.Tables(Global.s.a(538305261)).Columns.Contains(Global.s.a(538304818))
                                            If IsValid.ToString Then DoctoRelacionado.Serie = RowDocto(Global.s.a(538304818)).ToString

                                            IsValid = xmlDS.Tables(Global.s.a(538305261)).Columns.Contains(Global.s.a(538304814))
                                            If IsValid.ToString Then DoctoRelacionado.Folio = RowDocto(Global.s.a(538304814)).ToString

                                            IsValid = xmlDS.Tables(Global.s.a(538305261)).Columns.Contains(Global.s.a(538304858))
                                            If IsValid.ToString Then DoctoRelacionado.MonedaDR = RowDocto(Global.s.a(538304858)).ToString

                                            IsValid = xmlDS.Tables(Global.s.a(538305261)).Columns.Contains(Global.s.a(538304843))
                                            ' Unlike the neighbouring fields, the non-empty case
                                            ' passes the raw cell object rather than its string.
                                            ' The conversion on assignment therefore starts from
                                            ' the column's stored value.
                                            If IsValid.ToString Then DoctoRelacionado.TipoCambioDR = IIf(RowDocto(Global.s.a(538304843)).ToString = String.Empty, 0, RowDocto(Global.s.a(538304843)))

                                            IsValid = xmlDS.Tables(Global.s.a(538305261)).Columns.Contains(Global.s.a(538304892))
                                            If IsValid.ToString Then DoctoRelacionado.MetodoDePagoDR = RowDocto(Global.s.a(538304892)).ToString

                                            IsValid = xmlDS.Tables(Global.s.a(538305261)).Columns.Contains(Global.s.a(538304867))
                                            If IsValid.ToString Then DoctoRelacionado.NumParcialidad = RowDocto(Global.s.a(538304867)).ToString

                                            IsValid = xmlDS.Tables(Global.s.a(538305261)).Columns.Contains(Global.s.a(538304918))
                                            If IsValid.ToString Then DoctoRelacionado.ImpSaldoAnt = IIf(RowDocto(Global.s.a(538304918)).ToString = String.Empty, 0, RowDocto(Global.s.a(538304918)).ToString)

                                            IsValid = xmlDS.Tables(Global.s.a(538305261)).Columns.Contains(Global.s.a(538304952))
                                            If IsValid.ToString Then DoctoRelacionado.ImpPagado = IIf(RowDocto(Global.s.a(538304952)).ToString = String.Empty, 0, RowDocto(Global.s.a(538304952)).ToString)

                                            IsValid = xmlDS.Tables(Global.s.a(538305261)).Columns.Contains(Global.s.a(538304936))
                                            If IsValid.ToString Then DoctoRelacionado.ImpSaldoInsoluto = IIf(RowDocto(Global.s.a(538304936)).ToString = String.Empty, 0, RowDocto(Global.s.a(538304936)).ToString)

                                            ' Documents are added in table order, so their order
                                            ' within Documentos follows their order in the parsed
                                            ' XML.
                                            DoctosRelacionados.Add(DoctoRelacionado)
                                        End If

                                    Next

                                    'Complementos
                                    fPago.Documentos = DoctosRelacionados

                                End If
                            End If
                        End If

                        If xmlDS IsNot Nothing Then
                            If xmlDS.Tables.Contains(Global.s.a(538304977)) Then
                                If xmlDS.Tables(Global.s.a(538304977)).Rows.Count > 0 Then
                                    ' Created once per payment and shared by every matched tax row
                                    ' below.
                                    Dim ImpuestosTrasladados As New EntityObjects.CLS_Impuestos
                                    Dim ImpuestosList = New List(Of EntityObjects.CLS_Impuestos)

                                    For Each RowTrasladados As DataRow In xmlDS.Tables(Global.s.a(538304977)).Rows
                                        ' Uses the same linking column as the document loop to
                                        ' pick only the tax rows that belong to this payment.
                                        If RowTrasladados(Global.s.a(538304786)).ToString = RowSP(Global.s.a(538304786)).ToString Then
                                            ImpuestosTrasladados = New EntityObjects.CLS_Impuestos
                                            IsValid = xmlDS.Tables(Global.s.a(538304977)).Columns.Contains(Global.s.a(538304961))
                                            If IsValid.ToString Then ImpuestosTrasladados.TotalImpuestosRetenidos = IIf(RowTrasladados(Global.s.a(538304961)).ToString = String.Empty, 0, RowTrasladados(Global.s.a(538304961)).ToString)

                                            IsValid = xmlDS.Tables(Global.s.a(538304977)).Columns.Contains(Global.s.a(538305007))
                                            If IsValid.ToString Then ImpuestosTrasladados.TotalImpuestosTrasladados = IIf(RowTrasladados(Global.s.a(538305007)).ToString = String.Empty, 0, RowTrasladados(Global.s.a(538305007)).ToString)


                                            ' Retentions hang two levels below the tax row. Rows
                                            ' of an intermediate table are matched to the tax row
                                            ' on one key, and leaf rows are then matched to that
                                            ' intermediate row on a second key, mirroring two
                                            ' layers of nested elements.
                                            If xmlDS IsNot Nothing Then
                                                If xmlDS.Tables.Contains(Global.s.a(538304527)) Then
                                                    If xmlDS.Tables(Global.s.a(538304527)).Rows.Count > 0 Then

                                                        For Each RowRETiva As DataRow In xmlDS.Tables(Global.s.a(538304527)).Rows
                                                            If RowRETiva(Global.s.a(538304561)).ToString = RowTrasladados(Global.s.a(538304561)).ToString Then
                                                                If xmlDS IsNot Nothing Then
                                                                    If xmlDS.Tables.Contains(Global.s.a(538304546)) Then
                                                                        If xmlDS.Tables(Global.s.a(538304546)).Rows.Count > 0 Then
                                                                            Dim ComplementoRetencion As New EntityObjects.CLS_Retencion
                                                                            ' Each matching intermediate row builds a new list
                                                                            ' and assigns it to Retenciones. When several
                                                                            ' intermediate rows match the same tax row, the list
                                                                            ' from the last one is what remains.
                                                                            Dim ComplementosRETencion As New List(Of EntityObjects.CLS_Retencion)
                                                                            For Each Row162RETIVA As DataRow In xmlDS.Tables(Global.s.a(538304546)).Rows
                                                                                If Row162RETIVA(Global.s.a(538304594)).ToString = RowRETiva(Global.s.a(538304594)).ToString Then
                                                                                    ComplementoRetencion = New EntityObjects.CLS_Retencion
                                                                                    IsValid = xmlDS.Tables(Global.s.a(538304546)).Columns.Contains(Global.s.a(538304633))
                                                                                    If IsValid.ToString Then ComplementoRetencion.Impuesto = Row162RETIVA(Global.s.a(538304633)).ToString

                                                                                    IsValid = xmlDS.Tables(Global.s.a(538304546)).Columns.Contains(Global.s.a(538304630))
                                                                                    ' An empty Importe cell becomes 0; a value such as
                                                                                    ' "12.50" is passed through as its string.
                                                                                    If IsValid.ToString Then ComplementoRetencion.Importe = IIf(Row162RETIVA(Global.s.a(538304630)).ToString = String.Empty, 0, Row162RETIVA(Global.s.a(538304630)).ToString)
                                                                                    ComplementosRETencion.Add(ComplementoRetencion)
                                                                                End If
                                                                            Next
                                                                            ImpuestosTrasladados.Retenciones = ComplementosRETencion
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        Next


                                                    End If
                                                End If
                                            End If


                                            ' Transfers use the same two-level join as retentions.
                                            ' Intermediate rows are matched to the tax row, and
                                            ' leaf rows to the intermediate row on the second key.
                                            If xmlDS IsNot Nothing Then
                                                If xmlDS.Tables.Contains(Global.s.a(538304612)) Then
                                                    If xmlDS.Tables(Global.s.a(538304612)).Rows.Count > 0 Then
                                                        For Each Row162 As DataRow In xmlDS.Tables(Global.s.a(538304612)).Rows
                                                            If Row162(Global.s.a(538304561)).ToString = RowTrasladados(Global.s.a(538304561)).ToString Then
                                                                If xmlDS IsNot Nothing Then
                                                                    If xmlDS.Tables.Contains(Global.s.a(538304660)) Then
                                                                        If xmlDS.Tables(Global.s.a(538304660)).Rows.Count > 0 Then
                                                                            Dim ComplementoImpuesto As New EntityObjects.CLS_Traslado
                                                                            ' As with retentions, each matching intermediate row
                                                                            ' replaces Traslados with its own list, so only the
                                                                            ' last match's entries are kept.
                                                                            Dim ComplementosImpuesto As New List(Of EntityObjects.CLS_Traslado)
                                                                            For Each Row162T As DataRow In xmlDS.Tables(Global.s.a(538304660)).Rows
                                                                                If Row162T(Global.s.a(538304645)).ToString = Row162(Global.s.a(538304645)).ToString Then
                                                                                    ComplementoImpuesto = New EntityObjects.CLS_Traslado
                                                                                    IsValid = xmlDS.Tables(Global.s.a(538304660)).Columns.Contains(Global.s.a(538304633))
                                                                                    If IsValid.ToString Then ComplementoImpuesto.Impuesto = Row162T(Global.s.a(538304633)).ToString

                                                                                    IsValid = xmlDS.Tables(Global.s.a(538304660)).Columns.Contains(Global.s.a(538304694))
                                                                                    If IsValid.ToString Then ComplementoImpuesto.TipoFactor = Row162T(Global.s.a(538304694)).ToString

                                                                                    IsValid = xmlDS.Tables(Global.s.a(538304660)).Columns.Contains(Global.s.a(538304729))
                                                                                    ' For example, an empty cell gives 0, while
                                                                                    ' "0.160000" is passed on as that string and
                                                                                    ' converted on assignment.
                                                                                    If IsValid.ToString Then ComplementoImpuesto.TasaOCuota = IIf(Row162T(Global.s.a(538304729)).ToString = String.Empty, 0, Row162T(Global.s.a(538304729)).ToString)

                                                                                    IsValid = xmlDS.Tables(Global.s.a(538304660)).Columns.Contains(Global.s.a(538304630))
                                                                                    If IsValid.ToString Then ComplementoImpuesto.Importe = IIf(Row162T(Global.s.a(538304630)).ToString = String.Empty, 0, Row162T(Global.s.a(538304630)).ToString)
                                                                                    ComplementosImpuesto.Add(ComplementoImpuesto)
                                                                                End If
                                                                            Next
                                                                            ' If an intermediate row matches but none of its
                                                                            ' leaf rows do, Traslados is set to an empty list
                                                                            ' rather than left unset.
                                                                            ImpuestosTrasladados.Traslados = ComplementosImpuesto
                                                                        End If
                                                                    End If
                                                                End If


                                                            End If
                                                        Next
                                                    End If
                                                End If
                                            End If

                                            ' Added once for each matched tax row, after both
                                            ' nested lookups. A tax entry with no retentions or
                                            ' transfers still appears, with those properties left
                                            ' unset.
                                            ImpuestosList.Add(ImpuestosTrasladados)
                                        End If

                                        ' This assignment runs on every pass of the tax loop,
                                        ' matched or not, always with the same list object. fPago
                                        ' therefore ends up holding all matched entries, or an
                                        ' empty list when the table has rows but none match.
                                        fPago.Impuestos = ImpuestosList

                                    Next

                                End If
                            End If
                        End If

                        ' The payment is added even when none of its child tables exist, in which
                        ' case only its own fields and RFC are filled.
                        Pagos.Add(fPago)
                    Next
                End If
            End If
        End If

        ' Payments appear in the order of their rows in the parsed table.
        Return Pagos
    End Function
End Class
End Namespace

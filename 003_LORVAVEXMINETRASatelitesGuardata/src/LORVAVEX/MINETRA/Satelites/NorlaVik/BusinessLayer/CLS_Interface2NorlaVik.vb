' Imports a semicolon-separated list of CFDI UUIDs and returns a Hashtable mapping each UUID that
' failed to its exception message. Each UUID runs in its own database transaction. Payment form,
' payment method and place of issue are taken from the CFDI's operation, or else from its 3.2 or
' 3.3 XML. If a master row already exists, only the comprobante table is updated. Otherwise a new
' master row, comprobante row, additional books and tax lines are written. The XML is staged in a
' fixed temporary file under the startup path so later steps can read it back, and a log entry is
' saved for every UUID.
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core
Imports System.IO
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.Satelites.NorlaVik.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.Satelites.NorlaVik.BusinessLayer

Namespace BusinessLayer
    Partial Public Class CLS_IoXMLBAL

        Partial Public Class CLS_Interface2GuardataCore


            Private boMgr As CLS_BookDataset

            ''' <summary>
            ''' Punto de partida para iniciar importacion
            ''' </summary>
            ''' <param name="ListUUID"></param>
            ''' <remarks></remarks>
            Public Function StartImportation(ByVal ListUUID As String, ByVal ConnectionString As String, Origen As String) As Hashtable


                ' The outer Try covers everything outside the per-UUID handler. If ListUUID is
                ' Nothing, or the transaction object for a UUID cannot be created, the function
                ' returns Nothing instead of the error table, and the errors already collected are
                ' not returned.
                Try

                    ' Keyed by UUID with the exception message as value, so an empty table means
                    ' every UUID was processed without an exception.
                    Dim _Errores As New Hashtable

                    'crear array de UUIDS
                    Dim _ArrayUUIDS As String() = ListUUID.Split(New Char() {";"c})

                    ' These business objects are created once and reused for every UUID. Only the
                    ' log entry, the CFDI info and the transaction are recreated on each pass.
                    Dim OIBalMaestra As New CLS_gMaestraBAL
                    Dim _BitacoraBAL As New CLS_BitacoraBAL
                    Dim _BitacoraInfo As New CLS_BitacoraInfo
                    Dim _gComprobanteBAL As New CLS_gComprobanteBAL
                    Dim _gComprobanteInfo As New CLS_gComprobanteInfo

                    Dim _gTrasladosBAL As New CLS_gTrasladosBAL

                    Dim _gRetencionesBAL As New CLS_gRetencionesBAL

                    Dim _gMaestraInfo As CLS_gMaestraInfo

                    ' Split keeps empty entries, so "A;;B" or a trailing ";" produces an empty
                    ' UUID that goes through the loop like any other.
                    For uuidx As Integer = 0 To _ArrayUUIDS.Length - 1

                        Dim UUID As String = _ArrayUUIDS(uuidx)

                        Dim CFDI_Info = New CLS_ComprobanteInfo
                        ' A fresh log entry for each UUID means a failure before
                        ' FillBitacoraObject is logged on this new entry rather than on the
                        ' previous UUID's.
                        _BitacoraInfo = New CLS_BitacoraInfo

                        ' Each UUID gets its own transaction: committed on either success path,
                        ' rolled back in the Catch and disposed in the Finally, so one failing
                        ' UUID does not undo the others.
                        Dim DB As New CLS_SqlCommandWithTransaction(ConnectionString)

                        Try
                            'Obtener el CFDI ORIGINAL
                            CFDI_Info = GetComprobanteInfo(Origen, UUID, DB)

                            ' These three values end up on the new master row; they start empty so
                            ' the blank checks below can tell which still need a source.
                            Dim FormaPagoAux As String = String.Empty
                            Dim MetodoPagoAux As String = String.Empty
                            Dim LugarExpedicionAux As String = String.Empty
                            ' Any error in the operation lookup is swallowed and leaves the values
                            ' empty for the XML fallback. LugarExpedicion is copied from the
                            ' stored CFDI only when an operation is found.
                            Try
                                Dim operacionInfo As CLS_OperacionInfo = (New CLS_OperacionBAL) _
                                    .GetOperacion((New CLS_SerieBAL).GetSeriesBySerie(CFDI_Info.FolioSeries) _
                                                , CFDI_Info.OperationId)
                                If operacionInfo IsNot Nothing Then
                                    FormaPagoAux = operacionInfo.FormaPago
                                    MetodoPagoAux = operacionInfo.MetodoPago
                                    LugarExpedicionAux = CFDI_Info.LugarExpedicion
                                End If
                            Catch
                            End Try

                            'si no se encontró los datos en las Operaciones se buscan en el CFDI
                            If String.IsNullOrWhiteSpace(FormaPagoAux) OrElse String.IsNullOrWhiteSpace(MetodoPagoAux) OrElse String.IsNullOrWhiteSpace(LugarExpedicionAux) Then
                                ' Only values that are still blank are filled from the XML, so an
                                ' operation's values take priority. For example, if the operation
                                ' supplies payment form and method but the stored place of issue
                                ' is blank, only LugarExpedicion is read from the XML. Versions
                                ' other than "3.2" and "3.3" leave the blanks as they are.
                                Select Case CFDI_Info.Version.ToString

                                    Case "3.2"

                                        Dim CFDI_3_2 As New cfdv3_2.Comprobante

                                        CFDI_3_2 = cfdv3_2.Comprobante.Deserialize(CFDI_Info.CFDXML)
                                        If String.IsNullOrWhiteSpace(FormaPagoAux) Then
                                            FormaPagoAux = CFDI_3_2.formaDePago
                                        End If
                                        If String.IsNullOrWhiteSpace(MetodoPagoAux) Then
                                            MetodoPagoAux = CFDI_3_2.metodoDePago
                                        End If
                                        If String.IsNullOrWhiteSpace(LugarExpedicionAux) Then
                                            LugarExpedicionAux = CFDI_3_2.LugarExpedicion
                                        End If

                                    Case "3.3"

                                        Dim CFDI_3_3 As New cfdv3_3.Comprobante
                                        CFDI_3_3 = cfdv3_3.Comprobante _
                                        .Deserialize(CFDI_Info.CFDXML)
                                        If String.IsNullOrWhiteSpace(FormaPagoAux) Then
                                            FormaPagoAux = CFDI_3_3.FormaPago
                                        End If
                                        If String.IsNullOrWhiteSpace(MetodoPagoAux) Then
                                            MetodoPagoAux = CFDI_3_3.MetodoPago
                                        End If
                                        If String.IsNullOrWhiteSpace(LugarExpedicionAux) Then
                                            LugarExpedicionAux = CFDI_3_3.LugarExpedicion
                                        End If
                                End Select
                            End If

                            'Buscando Registro en Maestra
                            _gMaestraInfo = OIBalMaestra.GetEntityObjectsByUUID(UUID, DB)

                            ' A master row counts as existing only when it is found and has a
                            ' positive ID. In that case only the comprobante table is updated and
                            ' committed, and no master, tax or book rows are written.
                            If _gMaestraInfo IsNot Nothing AndAlso _gMaestraInfo.ID > 0 Then

                                _BitacoraInfo = FillBitacoraObject(_gMaestraInfo)
                                _BitacoraInfo.Message = "Ya Existe el registro en la Maestra de CFDI"
                                'Update en ComprobanteTable
                                UpdateComprobanteTable(CFDI_Info, Origen, DB)
                                DB.CommitTransaction()

                                ' Lets the Windows Forms message loop process pending events
                                ' between UUIDs so the UI keeps responding during a long import.
                                Application.DoEvents()

                            Else
                                'Update en ComprobanteTable
                                UpdateComprobanteTable(CFDI_Info, Origen, DB)
                                ' The new master row is built from the stored CFDI; the payment
                                ' values found above replace its own only when they are missing.
                                _gMaestraInfo = FillgMaestraObject(CFDI_Info, Origen, ConnectionString)
                                ' FormaDePago is replaced when it is Nothing or converts to zero
                                ' or less, e.g. "00", and the payment method is replaced in the
                                ' same step. A non-numeric value makes CDbl throw, which sends
                                ' this UUID to the Catch and rolls it back.
                                If _gMaestraInfo.FormaDePago Is Nothing OrElse CDbl(_gMaestraInfo.FormaDePago) <= 0 Then
                                    _gMaestraInfo.FormaDePago = FormaPagoAux
                                    _gMaestraInfo.MetodoDePago = MetodoPagoAux
                                End If
                                ' Place of issue is always overwritten, even with an empty string
                                ' when neither the operation nor the XML had one.
                                _gMaestraInfo.LugarExpedicion = LugarExpedicionAux
                                ' Save returns the new ID, and the payment, comprobante and tax
                                ' rows below are keyed to it.
                                _gMaestraInfo.ID = OIBalMaestra.Save(_gMaestraInfo, Nothing, DB)

                                ' Payment records are written only for a saved row whose
                                ' TipoComprobante is "PAGO" in any letter case. That call receives
                                ' the connection string, not this transaction.
                                If _gMaestraInfo.ID > 0 AndAlso _gMaestraInfo.TipoComprobante.ToUpper = "PAGO" Then
                                    Save_Pago_Guardata(Origen, ConnectionString, CStr(_gMaestraInfo.ID), CFDI_Info.UUID, _gMaestraInfo.XML)
                                End If

                                'Actualizar la bitacora
                                _BitacoraInfo = FillBitacoraObject(_gMaestraInfo)

                                Dim doc As New System.Xml.XmlDocument
                                doc.LoadXml(_gMaestraInfo.XML)
                                ' The master XML is written to a fixed file name because the later
                                ' readers take a file path. Each new UUID overwrites the same
                                ' file.
                                doc.Save(Path.Combine(Application.StartupPath, "_TEMPORALFILE_.XML"))

                                Dim _Table_Config As New DataTable
                                ' This one-column table only serves to hand the file path to
                                ' CreategComprobanteObject and the tax readers as a DataRow.
                                _Table_Config.Columns.Add("NOMBRE_CAMPO_DOCUMENTP")

                                Dim _DT_gComprobante = _Table_Config.NewRow
                                _DT_gComprobante("NOMBRE_CAMPO_DOCUMENTP") = Path.Combine(Application.StartupPath, "_TEMPORALFILE_.XML")
                                _Table_Config.Rows.Add(_DT_gComprobante)

                                ' Any version other than "3.3" is processed as 3.2.
                                If CFDI_Info.Version = "3.3" Then
                                    _gComprobanteInfo = CLS_IoXMLBAL.CreategComprobanteObject(_DT_gComprobante, _gMaestraInfo.ID, "3.3", String.Empty)
                                Else
                                    _gComprobanteInfo = CLS_IoXMLBAL.CreategComprobanteObject(_DT_gComprobante, _gMaestraInfo.ID, "3.2", String.Empty)
                                End If

                                _gComprobanteBAL.Save(_gComprobanteInfo, DB)


                                _BitacoraInfo = FillBitacoraObject(_gMaestraInfo)
                                ' The master and comprobante rows are committed here, before the
                                ' additional books and taxes, which are given the connection
                                ' string instead of this transaction.
                                DB.CommitTransaction()
                                Dim balZalrevik As New CLS_AdditionalComponentsBAL

                                balZalrevik.ConnectionString = ConnectionString
                                'Llenado de informacion adicional
                                balZalrevik.FillAdditionalBooks(Origen, Path.Combine(Application.StartupPath, "_TEMPORALFILE_.XML"), Nothing)

                                ' Tax lines are read again from the staged file. Traslado and
                                ' retención rows are saved only when the XML has at least one of
                                ' that kind.
                                If CFDI_Info.Version = "3.3" Then
                                    Dim oInfo As cfdv3_3.Comprobante = cfdv3_3.Comprobante.LoadFromFile(CStr(_DT_gComprobante("NOMBRE_CAMPO_DOCUMENTP")))
                                    If oInfo.Impuestos.Traslados.Count > 0 Then
                                        Dim LstTraslados As List(Of CLS_gTrasladosInfo) = CLS_IoXMLBAL.ImpuestosTrasladosComprobante(_DT_gComprobante, _gMaestraInfo.ID, "3.3")
                                        For Each lnea In LstTraslados
                                            _gTrasladosBAL.Save(lnea, ConnectionString)
                                        Next
                                    End If

                                    If oInfo.Impuestos.Retenciones.Count > 0 Then
                                        Dim LstRetenciones As List(Of CLS_gRetencionesInfo) = CLS_IoXMLBAL.ImpuestosRetencionesComprobante(_DT_gComprobante, _gMaestraInfo.ID, "3.3")

                                        For Each lnea In LstRetenciones
                                            _gRetencionesBAL.Save(lnea, ConnectionString)
                                        Next
                                    End If
                                Else
                                    Dim oInfo As cfdv3_2.Comprobante = cfdv3_2.Comprobante.LoadFromFile(CStr(_DT_gComprobante("NOMBRE_CAMPO_DOCUMENTP")))
                                    If oInfo.Impuestos.Traslados.Count > 0 Then
                                        Dim LstTraslados As List(Of CLS_gTrasladosInfo) = CLS_IoXMLBAL.ImpuestosTrasladosComprobante(_DT_gComprobante, _gMaestraInfo.ID, "3.2")
                                        For Each lnea In LstTraslados
                                            _gTrasladosBAL.Save(lnea, ConnectionString)
                                        Next
                                    End If

                                    If oInfo.Impuestos.Retenciones.Count > 0 Then
                                        Dim LstRetenciones As List(Of CLS_gRetencionesInfo) = CLS_IoXMLBAL.ImpuestosRetencionesComprobante(_DT_gComprobante, _gMaestraInfo.ID, "3.2")

                                        For Each lnea In LstRetenciones
                                            _gRetencionesBAL.Save(lnea, ConnectionString)
                                        Next
                                    End If
                                End If

                                Try
                                    ' The temporary file is deleted with any error ignored; this
                                    ' point is reached only when every step above succeeded.
                                    System.IO.File.Delete(Path.Combine(Application.StartupPath, "_TEMPORALFILE_.XML"))
                                Catch
                                End Try


                                Application.DoEvents()

                            End If

                        Catch ex As Exception
                            ' Rolls back this UUID's transaction; the loop then moves on to the
                            ' next UUID.
                            DB.RollBackTransaction()
                            ' If the same UUID fails twice in one list, the later message
                            ' replaces the earlier one.
                            _Errores(UUID) = ex.Message
                            ' The log entry records the exception message. If the failure came
                            ' before FillBitacoraObject, this is the fresh entry created at the
                            ' top of the iteration.
                            _BitacoraInfo.Message = ex.Message
                        Finally
                            DB.Dispose()
                            ' Runs on success and failure alike, so every UUID gets a log entry,
                            ' saved through a call that is not given DB.
                            _BitacoraBAL.Save(_BitacoraInfo)
                        End Try

                    Next

                    ' Returned after all UUIDs have been tried, whether or not any failed.
                    Return _Errores

                Catch
                    Return Nothing
                End Try

            End Function

        End Class


    End Class

End Namespace

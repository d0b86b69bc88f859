' Imports a set of XML invoice files, each mapped to an emitted-or-received flag, into the
' Guardata books, and records each accepted file's outcome in the multi-company log held in
' BitacoraInfo and BitacoraDetails. Files are taken in batches of up to 1000. For each batch,
' UUIDs are read and repeats dropped, stored statuses are fetched for the UUID list, and each
' remaining file is parsed into rows. A fresh CLS_gMaestraDAL gathers those rows and writes them
' with InsertBooksG. Progress and per-file results reach the caller through Callback.FireEvent,
' and the class field XMLImportados is appended to and returned.
Imports System.Xml
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_3

Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Imports CFDLib.Entities
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Multiempresa
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Complementos
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.Multiempresa

Namespace BusinessLayer
    Partial Public Class CLS_IoXMLBAL

        'Este proceso importa todos los archivos xml en UNA LISTA DE DICCIONARIO, con rutas distintas (el valor indica si es emitido o recibido).
        Public Function ImportarXMLBULKAndStatusMultiEmpresa(ByVal Callback As CLS_BackgroundCallBack, ByVal DicFiles As Dictionary(Of IO.FileInfo, String), ByVal MoveXML As Boolean, Optional ByVal ShowAll As Boolean = True) As String
            ' dt_bitacora supplies the schema of the per-file result row. GetXmlFileInfo fills one
            ' from it, and the per-file Catch creates an empty one from it when no row came back,
            ' so both paths reach the Finally block and the callbacks with the same columns. It is
            ' built before the Try, so an exception raised here is not wrapped with the import
            ' message and skips the log-saving Finally.
            Dim dt_bitacora As DataTable = GetBooks_BitacoraSchema()

            ' Any exception that escapes the batches lands in the Catch at the end, which wraps it
            ' in a Spanish message. The Finally there always completes the log counts and, when
            ' GuardarBitacora is set, saves the log, even after a batch insert has failed.
            Try
                Dim rutaArchivoXML As String = String.Empty
                Dim UUIDActual As String = String.Empty
                ' TerminarProceso is set only by the end test after a batch. The outer Do While
                ' repeats the whole batched pass until that test has set it.
                Dim TerminarProceso As Boolean = False

                ' GuardataInfo is shared by every file of the call. Each file replaces it with
                ' CreategMaestraObject, but the file text read further down is stored on the
                ' instance held before that replacement, which is the one passed to the first
                ' CreategComprobanteObject call.
                Dim GuardataInfo As New CLS_gMaestraInfo
                Dim gmaestraBAL As New CLS_gMaestraBAL

                Dim gMaestraDAL As New CLS_gMaestraDAL
                Dim gComprobanteDAL As New CLS_gComprobanteDAL
                ' The company read once here supplies the RFC copied into BitacoraInfo, into each
                ' detail entry and into the Popular_XML column of each result row.
                Dim CompaniaBAL As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL
                Dim CompaniaInfo As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo
                CompaniaInfo = CompaniaBAL.GetCompaniaInfo()

                ' Holds the UUID of each file that reached the end of the success path. It is
                ' never cleared between batches, so once any file has succeeded, each later batch
                ' calls InsertBooksG. A first batch in which nothing succeeded skips the insert.
                Dim ListaUUIDSInsertar As New List(Of String)

                ' These are empty tables shaped like each destination book, built once per call
                ' and handed to every batch. Each name passed here matches the name the table is
                ' registered under when a batch's BooksList is built, except tGenericAbonosDetail
                ' and tAnticipoanexoComprobante. Those two are registered under BookDetailName and
                ' SUB1.
                Dim tGenericCargos As DataTable = gmaestraBAL.GetTableSchemaG(gMaestraDAL.BookName, COLUMNAS_Global_cargos)
                Dim tGenericAbonos As DataTable = gmaestraBAL.GetTableSchemaG(gComprobanteDAL.BookName, COLUMNAS_Global_cargos)
                Dim tGenericAbonosDetail As DataTable = gmaestraBAL.GetTableSchemaG(gComprobanteDAL.BookName, COLUMNAS_Global_abonosDetail)
                Dim tGenericCFDI As DataTable = gmaestraBAL.GetTableSchemaG(TipoMaestra.CFDI.ToString, COLUMNAS_Global_cargos)
                Dim tGenericPago As DataTable = gmaestraBAL.GetTableSchemaG(TipoMaestra.Pago.ToString, COLUMNAS_Global_cargos)
                Dim tGenericImpTras As DataTable = gmaestraBAL.GetTableSchemaG(CatalogoNombres.ImportesTrasladados.ToString, COLUMNAS_Global_cargos)
                Dim tGenericImpRet As DataTable = gmaestraBAL.GetTableSchemaG(CatalogoNombres.ImportesRetenidos.ToString, COLUMNAS_Global_cargos)
                Dim tGenericPagoDocto As DataTable = gmaestraBAL.GetTableSchemaG(CatalogoNombres.PagoDocto.ToString, COLUMNAS_Global_cargos)
                Dim tGenericPagoImpuesto As DataTable = gmaestraBAL.GetTableSchemaG(CatalogoNombres.PagoImpuesto.ToString, COLUMNAS_Global_cargos)
                Dim tGenericPagoRet As DataTable = gmaestraBAL.GetTableSchemaG(TipoMaestra.PagoImpuestoRetenido.ToString, COLUMNAS_Global_cargos)
                Dim tGenericPagoTras As DataTable = gmaestraBAL.GetTableSchemaG(TipoMaestra.PagoImpuestoTraslado.ToString, COLUMNAS_Global_cargos)
                Dim tAbonosRecibo As DataTable = gmaestraBAL.GetTableSchemaG(TipoMaestra.Nomina.ToString, COLUMNAS_Global_cargos)
                Dim tAbonosComercioExterior As DataTable = gmaestraBAL.GetTableSchemaG(TipoMaestra.ComercioExterior.ToString, COLUMNAS_Global_cargos)
                Dim tAbonosComercioExteriorMercancia As DataTable = gmaestraBAL.GetTableSchemaG(TipoMaestra.ComercioExteriorMercancia.ToString, COLUMNAS_Global_cargos)
                Dim tMercanciaDescripcionEspecifica As DataTable = gmaestraBAL.GetTableSchemaG(TipoMaestra.ComMercDescEspecifica.ToString, COLUMNAS_Global_cargos)
                Dim twFiscalesAdicionales As DataTable = gmaestraBAL.GetTableSchemaG(TipoMaestra.FiscalesAdicionales.ToString, COLUMNAS_Global_cargos)
                Dim tAnticiposAplicados As DataTable = Nothing
                Dim tAbonosAnticipos As DataTable = Nothing
                Dim tAnticipoanexoComprobante As DataTable = Nothing

                ' The three advance tables exist only under the V1 license and stay Nothing
                ' otherwise. The same license test therefore guards their registration in every
                ' batch, so a Nothing table is never handed to AddDTToProcessG.
                If CONFIG.CONN_STRING_LICENSE = TipoLicencia.V1.ToString Then
                    tAnticiposAplicados = gmaestraBAL.GetTableSchemaG(TipoMaestra.AnticiposAplicados.ToString, COLUMNAS_Global_cargos)
                    tAbonosAnticipos = gmaestraBAL.GetTableSchemaG(TipoMaestra.Anticipos.ToString, COLUMNAS_Global_cargos)
                    tAnticipoanexoComprobante = gmaestraBAL.GetTableSchemaG(TipoMaestra.Anticipos.ToString, COLUMNAS_Global_abonosDetail)
                End If

                Dim tXMLImportBitacora As DataTable = gmaestraBAL.GetTableSchemaG(TipoMaestra.XMLImportBitacora.ToString, COLUMNAS_Global_abonos)

                ' DtStatus is replaced by each batch's status query. ListaUUIDSImportados collects
                ' UUIDs found stored as Cancelado for files whose flag equals
                ' COLUMNAS_Global_cargos, and it is sent to UpdateStatus_UUIDs once, after all
                ' batches. tBitacora is the work list of the current batch.
                Dim DtStatus As New DataTable
                Dim ListaUUIDSImportados As New List(Of String)
                Dim tBitacora As New DataTable

                ' A work row holds the file path, its UUID and the raw emitted-or-received value
                ' from DicFiles. The per-file loop reads these three columns back by name.
                tBitacora.Columns.Add(CLS_IoXMLBAL.NombreArchivo)
                tBitacora.Columns.Add(CLS_IoXMLBAL.CampoUUID)
                tBitacora.Columns.Add(CLS_IoXMLBAL.EmitidoRecibido)

                ' BitacoraInfo and BitacoraDetails are class members kept between calls. They are
                ' created only when missing, and NumBuscados is incremented rather than set, so
                ' several calls before a save add up into one log. The three dates are stamped
                ' only when the log is first created.
                If Me.BitacoraInfo Is Nothing Then
                    Me.BitacoraInfo = New CLS_BitacoraMultiempresa_Info
                    BitacoraInfo.FechaEjecucion = DateTime.Now
                    BitacoraInfo.FechaInicio = DateTime.Now
                    BitacoraInfo.FechaFin = DateTime.Now
                End If

                Me.BitacoraInfo.RFC = CompaniaInfo.Rfc
                ' NumBuscados counts every key, including files later rejected for an unreadable
                ' or repeated UUID. With 10 files of which 2 are rejected, it still grows by 10,
                ' and the final recount in the Finally block counts those 2 as errors.
                Me.BitacoraInfo.NumBuscados += DicFiles.Count

                If Me.BitacoraDetails Is Nothing Then
                    Me.BitacoraDetails = New List(Of CLS_BitacoraMultiempresa_Info.detailsInfo)
                End If

                ' When DicFiles has no entries, nothing below runs. The function then ends without
                ' reaching its Return, so the caller receives Nothing rather than XMLImportados.
                If (DicFiles IsNot Nothing AndAlso DicFiles.Count > 0) Then
                    Dim generalConfigBAL As New CLS_GeneralConfigBAL
                    Dim generalConfigInfo As CLS_GeneralConfigInfo
                    ' The general configuration supplies the error and processed paths, the date
                    ' type passed to GetXmlFileInfo, the ValidarEstatusSAT switch and the six
                    ' auto-import flags used for the catalogs.
                    generalConfigInfo = generalConfigBAL.GetGeneralConfig()

                    ' IIf evaluates both branches, so generalConfigInfo is read either way. When
                    ' MoveXML is False, the error path handed to GetXmlFileInfo is an empty
                    ' string.
                    Dim pathArchivosErroneos As String = IIf(MoveXML, generalConfigInfo.ImportErrorPath, String.Empty)
                    Dim pathArchivosProcesados As String = IIf(MoveXML, generalConfigInfo.ImportProcesedPath, String.Empty)

                    Dim tImpuestosTras As New CLS_gTrasladosInfo
                    Dim tImpuestosRet As New CLS_gRetencionesInfo

                    ' contArchivos starts at 1 and advances after each processed work row, whether
                    ' it succeeded or failed, across all batches. contArchivos - 1 is therefore
                    ' the number of rows processed so far, which feeds the progress text, the
                    ' SavesXMLStatus index and the end test.
                    Dim contArchivos As Integer = 1
                    ' ListaInsert is a comma-separated list of single-quoted UUIDs with embedded
                    ' quotes doubled, for example 'A','B'. It is never reset, so it holds every
                    ' accepted UUID of the call. It serves both as the repeat test and as the
                    ' argument to GetListaUUIDGStatus.
                    Dim ListaInsert As String = String.Empty
                    ' Files whose UUID could not be read or repeats an earlier file. They are left out of the progress total
                    ' and the end test.
                    Dim contError As Integer = 0
                    Dim tipoEmitidoRecibido As String
                    If DicFiles.Count > 0 Then
                        Do While Not TerminarProceso
                            ' Each pass of this For covers positions filesIndex to filesIndex +
                            ' 999. With 2500 files, batches start at 0, 1000 and 2000, and the
                            ' last one reads 500 files before the exit test stops it. Each batch
                            ' gets its own CLS_gMaestraDAL and its own InsertBooksG call.
                            For filesIndex As Integer = 0 To DicFiles.Count - 1 Step 1000
                                Dim gMaestraRecord As CLS_gMaestraDAL
                                tBitacora.Clear()
                                Dim ContFile As Integer = 0
                                Do
                                    ' The progress event fires before the end test, so one extra
                                    ' event is sent when a batch runs past the last file. Its
                                    ' count is ContFile + 1, the position within the current
                                    ' batch: the second batch of 2500 files starts again at "1 de
                                    ' 2500".
                                    Callback.FireEvent(New CLS_BackgroundResponseInfo() With {
                                      .StepCustom = "Procesando archivo..",
                                      .MssgGral = "Procesando archivo..",
                                       .MssgDet = $"{(ContFile) + 1} de {DicFiles.Count}.."
                            })
                                    ' This exit stops the batch at the last file, so the
                                    ' positional reads below never go past the end of DicFiles.
                                    ' Full batches end instead through Loop Until ContFile = 1000.
                                    If filesIndex + ContFile = DicFiles.Count Then Exit Do

                                    ' Keys and Values are read at the same position. That pairs
                                    ' each file with its own flag, because an unmodified
                                    ' Dictionary enumerates both collections in the same order.
                                    Dim currentFileinfo = DicFiles.Keys(filesIndex + ContFile)
                                    Dim uuidFile As String = GetUUID(currentFileinfo.FullName)
                                    tipoEmitidoRecibido = DicFiles.Values(filesIndex + ContFile)

                                    ' A file with an unreadable UUID, or one whose UUID is already
                                    ' in ListaInsert, gets no work row, no detail entry and no
                                    ' per-file callbacks. Its only trace is the increase in
                                    ' contError.
                                    If String.IsNullOrEmpty(uuidFile) Then
                                        contError += 1
                                    Else
                                        ' The search uses the quoted form so that one UUID cannot
                                        ' match inside a longer one: 'AB' is not found in
                                        ' 'XAB','C', although AB alone would be. The quote
                                        ' doubling matches the way the UUID is appended below.
                                        If Not ListaInsert.Contains("'" & uuidFile.Replace("'", "''") & "'") Then
                                            Dim rowNEW As DataRow = tBitacora.NewRow
                                            rowNEW(CLS_IoXMLBAL.NombreArchivo) = currentFileinfo.FullName
                                            rowNEW(CLS_IoXMLBAL.CampoUUID) = uuidFile
                                            rowNEW(CLS_IoXMLBAL.EmitidoRecibido) = tipoEmitidoRecibido

                                            tBitacora.Rows.Add(rowNEW)

                                            If String.IsNullOrEmpty(ListaInsert) Then
                                                ListaInsert = "'" & rowNEW(CLS_IoXMLBAL.CampoUUID).ToString.Replace("'", "''") & "'"
                                            Else
                                                ListaInsert = ListaInsert & ",'" & rowNEW(CLS_IoXMLBAL.CampoUUID).ToString.Replace("'", "''") & "'"
                                            End If
                                        Else
                                            contError += 1
                                        End If
                                    End If
                                    ContFile += 1
                                Loop Until ContFile = 1000

                                ' Assigned, not added. This sets NumError to the number of files
                                ' without a usable UUID so far and replaces what per-file failures had
                                ' added. The method's Finally block recomputes it from the
                                ' details.
                                Me.BitacoraInfo.NumError = contError

                                ' The status query receives the whole accumulated ListaInsert, so
                                ' rows for UUIDs from earlier batches also come back. The per-file
                                ' lookup below filters DtStatus by UUID before it uses any row.
                                DtStatus = gMaestraDAL.GetListaUUIDGStatus(ListaInsert)
                                ' A new record object is built per batch and registers each book
                                ' table with its name. The same schema tables created at the start
                                ' are passed in every batch.
                                gMaestraRecord = New CLS_gMaestraDAL
                                gMaestraRecord.BooksList = New List(Of CLS_gMaestraDAL.GuardataBooks)
                                gMaestraRecord.BooksList.Add(gMaestraRecord.AddDTToProcessG(tGenericCargos, gMaestraDAL.BookName))
                                gMaestraRecord.BooksList.Add(gMaestraRecord.AddDTToProcessG(tGenericAbonos, gComprobanteDAL.BookName))
                                gMaestraRecord.BooksList.Add(gMaestraRecord.AddDTToProcessG(tGenericAbonosDetail, gComprobanteDAL.BookDetailName))
                                gMaestraRecord.BooksList.Add(gMaestraRecord.AddDTToProcessG(tGenericCFDI, TipoMaestra.CFDI.ToString))
                                gMaestraRecord.BooksList.Add(gMaestraRecord.AddDTToProcessG(tGenericPago, TipoMaestra.Pago.ToString))
                                gMaestraRecord.BooksList.Add(gMaestraRecord.AddDTToProcessG(tGenericImpTras, CatalogoNombres.ImportesTrasladados.ToString))
                                gMaestraRecord.BooksList.Add(gMaestraRecord.AddDTToProcessG(tGenericImpRet, CatalogoNombres.ImportesRetenidos.ToString))
                                gMaestraRecord.BooksList.Add(gMaestraRecord.AddDTToProcessG(tGenericPagoDocto, CatalogoNombres.PagoDocto.ToString))
                                gMaestraRecord.BooksList.Add(gMaestraRecord.AddDTToProcessG(tGenericPagoImpuesto, CatalogoNombres.PagoImpuesto.ToString))
                                gMaestraRecord.BooksList.Add(gMaestraRecord.AddDTToProcessG(tGenericPagoRet, TipoMaestra.PagoImpuestoRetenido.ToString))
                                gMaestraRecord.BooksList.Add(gMaestraRecord.AddDTToProcessG(tAbonosRecibo, TipoMaestra.Nomina.ToString))
                                gMaestraRecord.BooksList.Add(gMaestraRecord.AddDTToProcessG(tGenericPagoTras, TipoMaestra.PagoImpuestoTraslado.ToString))
                                gMaestraRecord.BooksList.Add(gMaestraRecord.AddDTToProcessG(tAbonosComercioExterior, TipoMaestra.ComercioExterior.ToString))
                                gMaestraRecord.BooksList.Add(gMaestraRecord.AddDTToProcessG(tAbonosComercioExteriorMercancia, TipoMaestra.ComercioExteriorMercancia.ToString))
                                gMaestraRecord.BooksList.Add(gMaestraRecord.AddDTToProcessG(tMercanciaDescripcionEspecifica, TipoMaestra.ComMercDescEspecifica.ToString))
                                gMaestraRecord.BooksList.Add(gMaestraRecord.AddDTToProcessG(twFiscalesAdicionales, TipoMaestra.FiscalesAdicionales.ToString))

                                If CONFIG.CONN_STRING_LICENSE = TipoLicencia.V1.ToString Then
                                    gMaestraRecord.BooksList.Add(gMaestraRecord.AddDTToProcessG(tAnticiposAplicados, TipoMaestra.AnticiposAplicados.ToString))
                                    gMaestraRecord.BooksList.Add(gMaestraRecord.AddDTToProcessG(tAbonosAnticipos, TipoMaestra.Anticipos.ToString))
                                    gMaestraRecord.BooksList.Add(gMaestraRecord.AddDTToProcessG(tAnticipoanexoComprobante, TipoMaestra.SUB1.ToString))
                                End If
                                gMaestraRecord.BooksList.Add(gMaestraRecord.AddDTToProcessG(tXMLImportBitacora, TipoMaestra.XMLImportBitacora.ToString))

                                ' Every Id counter starts at 0 for each batch. The payroll code
                                ' below treats each counter as the next free id, so the row just
                                ' written has id counter - 1. It also uses the counters as row
                                ' positions in the book tables, so within a batch a row's position
                                ' and its id must stay in step.
                                gMaestraRecord.IdMaestra = 0
                                gMaestraRecord.IdComprobante = 0
                                gMaestraRecord.IdImpuestoTras = 0
                                gMaestraRecord.IdImpuestoRet = 0
                                gMaestraRecord.IdPago = 0
                                gMaestraRecord.IdPagoDocto = 0
                                gMaestraRecord.IdPagoImpuesto = 0
                                gMaestraRecord.IdPagoRet = 0
                                gMaestraRecord.IdPagoTras = 0
                                gMaestraRecord.IdRecibo = 0
                                gMaestraRecord.IdBitacora = 0
                                gMaestraRecord.IdComercioExterior = 0
                                gMaestraRecord.IdComercioExteriorMercancia = 0
                                gMaestraRecord.IdMercanciaDescripcionEspecifica = 0

                                ' Each accepted file runs inside its own Try, so a failure marks
                                ' only that file. Its Finally block always writes a detail entry
                                ' and fires SavesXMLStatus, and contArchivos then advances.
                                For Each rowFile As DataRow In tBitacora.Rows
                                    Dim RespuestaVal As String = String.Empty
                                    Dim detailLOG As New CLS_BitacoraMultiempresa_Info.detailsInfo
                                    Dim RowXMLInfo As DataRow = Nothing
                                    tipoEmitidoRecibido = rowFile(CLS_IoXMLBAL.EmitidoRecibido).ToString

                                    Try
                                        With detailLOG
                                            .Archivo = rowFile(CLS_IoXMLBAL.NombreArchivo)
                                            .RealizadoPor = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Nombre
                                            .FechaCreacion = DateTime.Now
                                            .RFCEmpresa = CompaniaInfo.Rfc
                                            .UUID = rowFile(CLS_IoXMLBAL.CampoUUID)
                                        End With

                                        ' A numeric flag is True when nonzero: "1" gives True and
                                        ' "0" gives False. Any other text goes through implicit
                                        ' string-to-Boolean conversion, so "True" and "False" work
                                        ' and other text throws. The Catch then records the error
                                        ' on a fresh result row, because RowXMLInfo is still
                                        ' Nothing at this point.
                                        Dim isEmitido As Boolean
                                        If IsNumeric(tipoEmitidoRecibido) Then
                                            isEmitido = Convert.ToBoolean(Convert.ToInt64(tipoEmitidoRecibido))
                                        Else
                                            isEmitido = tipoEmitidoRecibido
                                        End If


                                        RowXMLInfo = Nothing
                                        ' GetXmlFileInfo returns the result row for this file,
                                        ' built on the dt_bitacora schema. Its CampoMensaje
                                        ' carries any problem found, and its version column
                                        ' selects the parsing model further down.
                                        RowXMLInfo = GetXmlFileInfo(generalConfigInfo.TipoFecha, rowFile(CLS_IoXMLBAL.NombreArchivo), pathArchivosErroneos, dt_bitacora, Nothing, isEmitido)
                                        Dim mensajeXML As String = RowXMLInfo(CampoMensaje).ToString
                                        ' Any message containing "Ya existe" is rewritten to the
                                        ' fixed duplicate text, status 2 is set, and the file is
                                        ' reported and then failed by the throw. That text does
                                        ' not contain "La Factura ya existe en la BD", so these
                                        ' files end up in ListXMLError only, not in XMLImportados.
                                        If mensajeXML.Contains("Ya existe") Or mensajeXML = "Ya existe una factura con el mismo UUID en el sistema." Then
                                            RowXMLInfo(CampoMensaje) = "Ya existe una factura con el mismo UUID en el sistema."
                                            RowXMLInfo(Popular_Estatus) = 2
                                            Me.BitacoraInfo.NumError += 1
                                            RowXMLInfo(Popular_XML) = CompaniaInfo.Rfc

                                            Callback.FireEvent(New CLS_BackgroundResponseInfo() With {
                                                       .StepCustom = "VerificandoSatStatus",
                                                       .Obj = RowXMLInfo
                                                       })

                                            ' The total shown is DicFiles.Count less the
                                            ' rejections counted so far. In a later batch that
                                            ' total may still drop as more rejections are found.
                                            ' With 10 files and 2 rejected, the third processed
                                            ' file shows "3 de 8".
                                            Callback.FireEvent(New CLS_BackgroundResponseInfo() With {
                                                       .StepCustom = "Procesando archivo..",
                                                       .MssgGral = $"Archivo: {contArchivos} de {DicFiles.Count - contError}",
                                                       .MssgDet = rowFile(CLS_IoXMLBAL.CampoUUID)
                                            })
                                            Throw New Exception("Ya existe una factura con el mismo UUID en el sistema.")
                                        End If

                                        ' A DBNull CampoMensajeEstatus is turned into an empty
                                        ' string here, so the catalog step in the Finally block
                                        ' skips this row unless a later step fills the column.
                                        If RowXMLInfo(CampoMensajeEstatus) Is DBNull.Value OrElse String.IsNullOrEmpty(RowXMLInfo(CampoMensajeEstatus)) Then RowXMLInfo(CampoMensajeEstatus) = String.Empty
                                        RowXMLInfo(Popular_XML) = CompaniaInfo.Rfc


                                        Callback.FireEvent(New CLS_BackgroundResponseInfo() With {
                                                            .StepCustom = "VerificandoSatStatus",
                                                            .Obj = RowXMLInfo
                                                            })

                                        Callback.FireEvent(New CLS_BackgroundResponseInfo() With {
                                            .StepCustom = "Procesando archivo..",
                                            .MssgGral = $"Archivo: {contArchivos} de {DicFiles.Count - contError}",
                                            .MssgDet = rowFile(CLS_IoXMLBAL.CampoUUID)
                                        })

                                        Dim catSATComExtInfo As List(Of CLS_ComercioExteriorInfo) = Me.ComplementoComercioExteriorInfoFile
                                        rutaArchivoXML = rowFile(CLS_IoXMLBAL.NombreArchivo)

                                        Dim RowsFilter As DataRow() = Nothing
                                        ' DtStatus can be Nothing or empty, for example when every
                                        ' stored status is missing. RowsFilter then stays Nothing
                                        ' and the stored-record check below is skipped.
                                        If DtStatus IsNot Nothing AndAlso DtStatus.Rows.Count > 0 Then
                                            RowsFilter = DtStatus.Select($"{CampoUUID} = '{RowXMLInfo(CLS_IoXMLBAL.CampoUUID)}'")
                                        End If

                                        ' A match on the stored status always fails the file with
                                        ' "La Factura ya existe en la BD". The code reads column 0
                                        ' of DtStatus as the UUID and column 1 as the stored
                                        ' status. When that status equals Cancelado and the flag
                                        ' equals COLUMNAS_Global_cargos, the UUID is also queued
                                        ' for UpdateStatus_UUIDs at the end.
                                        If RowsFilter IsNot Nothing AndAlso RowsFilter.Count > 0 Then
                                            Dim estatus_compara As String = RowsFilter(0).Item(1).ToString

                                            If RowsFilter(0).Item(1).ToString = CLS_gMaestraBAL.ComprobanteEstatus.Cancelado And tipoEmitidoRecibido = COLUMNAS_Global_cargos Then
                                                ListaUUIDSImportados.Add(RowsFilter(0).Item(0).ToString)
                                            End If
                                            ' The message reads ComprobanteEstatus and
                                            ' UsuarioActualizaStatus from the result row, not from
                                            ' DtStatus.
                                            RowXMLInfo(CampoMensaje) = String.Format("La Factura ya existe en la BD (Estatus {0} - De quien actualizó: {1})", RowXMLInfo("ComprobanteEstatus"), RowXMLInfo("UsuarioActualizaStatus"))
                                            RowXMLInfo(Popular_Estatus) = 2
                                            Me.BitacoraInfo.NumError += 1
                                            Throw New Exception("La Factura ya existe en la BD")
                                        End If


                                        If IsValid(rutaArchivoXML) Then



                                            Dim objComprobante33 As New Comprobante
                                            Dim objComprobante32 As New cfdv3_2.Comprobante
                                            ' The raw file text is stored on the GuardataInfo held
                                            ' at this point, and gComprobanteInfo is seeded from
                                            ' that instance before either parsing branch replaces
                                            ' GuardataInfo.
                                            GuardataInfo.XML = ReadTextFile(rutaArchivoXML, Nothing)


                                            Dim gComprobanteInfo As New CLS_gComprobanteInfo
                                            gComprobanteInfo = CreategComprobanteObject(Nothing, GuardataInfo, 0)

                                            Dim version As String = RowXMLInfo(CampoVersion).ToString

                                            ' Only Nomenclatura.Cfd33 is read with the 3.3 model
                                            ' and its discount routine. Any other version is read
                                            ' with the 3.2 model, gets SetImpuestoISH, and uses
                                            ' the Nom11 discount routine. In both branches
                                            ' UUIDActual is taken before the payment split can add
                                            ' a suffix.
                                            If version = Nomenclatura.Cfd33 Then
                                                objComprobante33 = Comprobante.LoadFromFile(rutaArchivoXML)
                                                GuardataInfo = CreategMaestraObject(RowXMLInfo)

                                                gComprobanteInfo = CreategComprobanteObject3_3(gComprobanteInfo, objComprobante33, rutaArchivoXML)

                                                GuardataInfo.Descuento = obtenerImporteTotalDescuentos(objComprobante33)
                                                UUIDActual = GuardataInfo.uuid
                                            Else
                                                objComprobante32 = cfdv3_2.Comprobante.LoadFromFile(rutaArchivoXML)
                                                GuardataInfo = CreategMaestraObject(RowXMLInfo)
                                                SetImpuestoISH(GuardataInfo, objComprobante32)
                                                gComprobanteInfo = CreategComprobanteObject(gComprobanteInfo, objComprobante32, rutaArchivoXML)
                                                UUIDActual = GuardataInfo.uuid

                                                GuardataInfo.Descuento = obtenerImporteTotalDescuentosNom11(objComprobante32)
                                            End If

                                            ' Parsing happens first, but any message
                                            ' GetXmlFileInfo left in the result row still fails
                                            ' the file here, before anything is added to the
                                            ' batch's books.
                                            If Not String.IsNullOrEmpty(RowXMLInfo(CampoMensaje).ToString()) Then
                                                Throw New Exception(RowXMLInfo(CampoMensaje).ToString())
                                            End If

                                            ' Tax lists come from the 3.2 object only when the
                                            ' version equals Cfd32, and from the 3.3 object
                                            ' otherwise. Payments are read only for Cfd33, so the
                                            ' 3.2 build below receives Nothing for tpagos.
                                            Dim listImpuestosTras As List(Of CLS_gTrasladosInfo) = If(version = Nomenclatura.Cfd32, gMaestraDAL.GetImpuestosTrasladados32G(objComprobante32), gMaestraDAL.GetImpuestosTrasladados33G(objComprobante33))
                                            Dim listImpuestosRet As List(Of CLS_gRetencionesInfo) = If(version = Nomenclatura.Cfd32, gMaestraDAL.GetImpuestosRetenidos32G(objComprobante32), gMaestraDAL.GetImpuestosRetenidos33G(objComprobante33))
                                            Dim tpagos As List(Of CLS_Pago) = If(version = Nomenclatura.Cfd33, gMaestraDAL.GetPagosG(rutaArchivoXML), Nothing)

                                            If version = Nomenclatura.Cfd32 Then

                                                Dim msjResponse As String = gMaestraRecord.BuildDataBooksG(GuardataInfo, gComprobanteInfo, listImpuestosTras, listImpuestosRet, tpagos, catSATComExtInfo, String.Empty, Nothing, Nothing)

                                                If Not String.IsNullOrEmpty(msjResponse) Then
                                                    Throw New Exception(msjResponse)
                                                End If
                                            End If


                                            ' A 3.3 file with no payments is built once. One with
                                            ' payments is built once per payment, each call
                                            ' carrying a single-payment list, so each payment
                                            ' produces its own set of book rows.
                                            If version = Nomenclatura.Cfd33 Then
                                                If tpagos.Count = 0 Then
                                                    Dim msjResponse As String = gMaestraRecord.BuildDataBooksG(GuardataInfo, gComprobanteInfo, listImpuestosTras, listImpuestosRet, tpagos, catSATComExtInfo, String.Empty, Nothing, Nothing)

                                                    If Not String.IsNullOrEmpty(msjResponse) Then
                                                        Throw New Exception(msjResponse)
                                                    End If
                                                Else
                                                    Dim UUIDNuevo As String = GuardataInfo.uuid
                                                    For i As Integer = 0 To tpagos.Count - 1 Step 1

                                                        Dim pagosNuevo As New List(Of CLS_Pago)
                                                        pagosNuevo.Add(tpagos(i))

                                                        ' The first payment keeps the UUID and later ones
                                                        ' get an index suffix: with UUID ABC and three
                                                        ' payments the rows carry ABC, ABC_1 and ABC_2.
                                                        ' After the loop, GuardataInfo and gComprobanteInfo
                                                        ' keep the last suffix, while UUIDActual still holds
                                                        ' ABC for ListaUUIDSInsertar.
                                                        If i > 0 Then
                                                            GuardataInfo.uuid = $"{UUIDNuevo}_{i.ToString}"
                                                            gComprobanteInfo.UUID = $"{UUIDNuevo}_{i.ToString}"
                                                        End If

                                                        Dim msjResponse As String = gMaestraRecord.BuildDataBooksG(GuardataInfo, gComprobanteInfo, listImpuestosTras, listImpuestosRet, pagosNuevo, catSATComExtInfo, String.Empty, Nothing, Nothing)

                                                        If Not String.IsNullOrEmpty(msjResponse) Then
                                                            Throw New Exception(msjResponse)
                                                        End If
                                                    Next
                                                End If
                                            End If

                                            Dim generalBAL As New CLS_ReciboBAL
                                            Dim comprobanteNomina As New cfdv3_2.Comprobante
                                            Dim entidadNomina As New NominaEntity

                                            ' The payroll builders of CLS_ReciboBAL take a
                                            ' cfdv3_2.Comprobante. A 3.3 payroll file is therefore
                                            ' copied field by field into that shape, with the
                                            ' receptor address filled with empty strings and
                                            ' ClaveUnidad used as the unit, while a 3.2 file is
                                            ' used as it is.
                                            If GuardataInfo.Origen = Enumeraciones.OrigenMaestra.Nomina.ToString Then
                                                If version = Nomenclatura.Cfd33 Then
                                                    comprobanteNomina.Complemento = New cfdv3_2.ComprobanteComplemento
                                                    comprobanteNomina.Complemento.Any = objComprobante33.Complemento.Any

                                                    comprobanteNomina.Emisor = New cfdv3_2.ComprobanteEmisor
                                                    comprobanteNomina.Emisor.rfc = objComprobante33.Emisor.Rfc
                                                    comprobanteNomina.Emisor.nombre = objComprobante33.Emisor.Nombre

                                                    comprobanteNomina.Receptor = New cfdv3_2.ComprobanteReceptor
                                                    comprobanteNomina.Receptor.rfc = objComprobante33.Receptor.Rfc
                                                    comprobanteNomina.Receptor.nombre = objComprobante33.Receptor.Nombre
                                                    comprobanteNomina.Receptor.Domicilio = New cfdv3_2.t_Ubicacion
                                                    comprobanteNomina.Receptor.Domicilio.calle = String.Empty
                                                    comprobanteNomina.Receptor.Domicilio.noExterior = String.Empty
                                                    comprobanteNomina.Receptor.Domicilio.noInterior = String.Empty
                                                    comprobanteNomina.Receptor.Domicilio.referencia = String.Empty
                                                    comprobanteNomina.Receptor.Domicilio.colonia = String.Empty
                                                    comprobanteNomina.Receptor.Domicilio.localidad = String.Empty
                                                    comprobanteNomina.Receptor.Domicilio.municipio = String.Empty
                                                    comprobanteNomina.Receptor.Domicilio.estado = String.Empty
                                                    comprobanteNomina.Receptor.Domicilio.pais = String.Empty
                                                    comprobanteNomina.Receptor.Domicilio.codigoPostal = String.Empty


                                                    comprobanteNomina.serie = objComprobante33.Serie
                                                    comprobanteNomina.folio = objComprobante33.Folio
                                                    comprobanteNomina.Moneda = objComprobante33.Moneda
                                                    comprobanteNomina.TipoCambio = objComprobante33.TipoCambio.ToString
                                                    comprobanteNomina.metodoDePago = objComprobante33.MetodoPago
                                                    comprobanteNomina.condicionesDePago = objComprobante33.CondicionesDePago
                                                    comprobanteNomina.formaDePago = objComprobante33.FormaPago
                                                    comprobanteNomina.subTotal = objComprobante33.SubTotal
                                                    comprobanteNomina.total = objComprobante33.Total

                                                    comprobanteNomina.Conceptos = New List(Of cfdv3_2.ComprobanteConcepto)
                                                    For Each concepto As cfdv3_3.ComprobanteConcepto In objComprobante33.Conceptos
                                                        Dim conceptoNew As New cfdv3_2.ComprobanteConcepto
                                                        conceptoNew.cantidad = concepto.Cantidad
                                                        conceptoNew.descripcion = concepto.Descripcion
                                                        conceptoNew.importe = concepto.Importe
                                                        conceptoNew.noIdentificacion = concepto.NoIdentificacion
                                                        conceptoNew.unidad = concepto.ClaveUnidad
                                                        conceptoNew.valorUnitario = concepto.ValorUnitario

                                                        comprobanteNomina.Conceptos.Add(conceptoNew)
                                                    Next

                                                    comprobanteNomina.Conceptos(0).descripcion = objComprobante33.Conceptos(0).Descripcion
                                                Else
                                                    comprobanteNomina = objComprobante32
                                                End If

                                                ' A ReadXml failure is ignored. The DataSet then has
                                                ' no Percepciones table, the test below fails, and
                                                ' the file is stored without payroll receipt rows.
                                                Dim ds As New DataSet
                                                Try
                                                    ds.ReadXml(rutaArchivoXML)
                                                Catch ex As Exception

                                                End Try

                                                Dim ds12_Collection As New List(Of CLS_BookDataset)
                                                ' A builder is chosen only when a Percepciones table
                                                ' has at least one row and a version column. The
                                                ' value "Nomina12" yields a list of datasets and any
                                                ' other value yields a single one. Each dataset
                                                ' becomes one receipt below.
                                                If ds IsNot Nothing AndAlso ds.Tables.Contains("Percepciones") AndAlso ds.Tables("Percepciones").Rows.Count > 0 AndAlso ds.Tables("Percepciones").Columns.Contains(CampoVersion) Then
                                                    If ds.Tables("Percepciones").Rows(0)(CampoVersion).ToString = "Nomina12" Then
                                                        ds12_Collection = generalBAL.GetNomina12BookDataSet_List(rutaArchivoXML, comprobanteNomina, GuardataInfo.uuid)
                                                    Else
                                                        Dim cadsc As CLS_BookDataset = generalBAL.GetNominaBookDataSet(rutaArchivoXML, comprobanteNomina, GuardataInfo.uuid)
                                                        ds12_Collection.Add(cadsc)
                                                    End If

                                                End If
                                                If ds12_Collection.Count > 0 Then

                                                    ' ContadorInternoNomina numbers the datasets. The
                                                    ' first one reuses the master and comprobante rows
                                                    ' already produced by BuildDataBooksG, and each
                                                    ' later one gets new rows and a suffixed UUID.
                                                    Dim ContadorInternoNomina As Integer = 0
                                                    For Each ds12Temp In ds12_Collection
                                                        Dim UUIDHeaderNomina As String = If(String.IsNullOrEmpty(ds12Temp.HeaderTable.Rows(0).Item(TipoNombresFacturas.UUID.ToString).ToString), String.Empty, ds12Temp.HeaderTable.Rows(0).Item(TipoNombresFacturas.UUID.ToString).ToString)
                                                        If ContadorInternoNomina > 0 Then
                                                            ' The text Tim is removed from GuardataInfo.uuid
                                                            ' before it is searched for in the header UUID. With
                                                            ' uuid XYZ and a header UUID of XYZ, the second
                                                            ' dataset becomes XYZ_1 and the third XYZ_2.
                                                            UUIDHeaderNomina = UUIDHeaderNomina.Replace(GuardataInfo.uuid.Replace(TipoNombresFacturas.Tim.ToString, String.Empty), $"{GuardataInfo.uuid.Replace(TipoNombresFacturas.Tim.ToString, String.Empty)}_{ContadorInternoNomina.ToString}")
                                                        End If
                                                        Dim FechaPagoString As String
                                                        ' An empty FechaPago stays empty. Otherwise it is
                                                        ' parsed and formatted with Formato_Fecha, and a
                                                        ' value that cannot be parsed throws, failing the
                                                        ' whole file through the per-file Catch.
                                                        If String.IsNullOrEmpty(ds12Temp.HeaderTable.Rows(0).Item("FechaPago").ToString) Then
                                                            FechaPagoString = String.Empty
                                                        Else
                                                            Dim FechaPago As Date = Convert.ToDateTime(ds12Temp.HeaderTable.Rows(0).Item("FechaPago"))
                                                            FechaPagoString = FechaPago.ToString(Formato_Fecha)
                                                        End If
                                                        Dim StrFechaPago = FechaPagoString
                                                        Dim StrTipoNomina = If(String.IsNullOrEmpty(ds12Temp.HeaderTable.Rows(0).Item("TipoNomina").ToString), String.Empty, ds12Temp.HeaderTable.Rows(0).Item("TipoNomina").ToString)

                                                        ' Each header row becomes one tAbonosRecibo row.
                                                        ' Each listed column is copied when the source table
                                                        ' has it and set to DBNull otherwise, so a column
                                                        ' absent from one payroll version still gets a
                                                        ' value.
                                                        For Each rowDetail As DataRow In ds12Temp.HeaderTable.Rows
                                                            Dim AbonoExist As DataRow = tAbonosRecibo.NewRow
                                                            ' idcomp takes the running IdRecibo, which advances
                                                            ' once per receipt row further down, so receipt ids
                                                            ' in a batch are 0, 1, 2 and so on.
                                                            AbonoExist("idcomp") = gMaestraRecord.IdRecibo
                                                            AbonoExist(gComprobanteDAL.GetIdComprobanteColumnName) = 0
                                                            AbonoExist(CampoFechaEmision) = DateTime.Now.ToString(Formato_Fecha)
                                                            AbonoExist(BitacoraColumns.Usuario.ToString) = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Iniciales
                                                            AbonoExist(CampoRegistroPatronal) = 0
                                                            AbonoExist("idDatoExtra") = 0
                                                            AbonoExist(CampoEstado) = 1
                                                            AbonoExist(TipoNombresFacturas.UUID.ToString) = UUIDHeaderNomina
                                                            AbonoExist("idAnexoPersona") = 0
                                                            ' The first dataset links to IdComprobante - 1, the
                                                            ' comprobante just produced by BuildDataBooksG. A
                                                            ' later dataset links to IdComprobante itself, which
                                                            ' is the id of the Abonos row added for it below,
                                                            ' before the counter advances. With the counter at
                                                            ' 5, the first receipt links to 4 and the second to
                                                            ' 5.
                                                            AbonoExist(gMaestraDAL.IdComprobanteColumnName) = gMaestraRecord.IdComprobante - If(ContadorInternoNomina = 0, 1, 0)
                                                            AbonoExist(TipoMaestra.Descripcion.ToString) = If(rowDetail.Table.Columns.Contains(TipoMaestra.Descripcion.ToString), rowDetail(TipoMaestra.Descripcion.ToString), DBNull.Value)
                                                            AbonoExist(CampoReceptorCURP) = If(rowDetail.Table.Columns.Contains(CampoReceptorCURP), rowDetail(CampoReceptorCURP), DBNull.Value)
                                                            AbonoExist(CampoNumEmpleado) = If(rowDetail.Table.Columns.Contains(CampoNumEmpleado), rowDetail(CampoNumEmpleado), DBNull.Value)
                                                            AbonoExist("Nombre") = If(rowDetail.Table.Columns.Contains("Nombre"), rowDetail("Nombre"), DBNull.Value)
                                                            AbonoExist(TipoVersion) = If(rowDetail.Table.Columns.Contains(TipoVersion), rowDetail(TipoVersion), DBNull.Value)
                                                            AbonoExist("idOrigen") = If(rowDetail.Table.Columns.Contains("idOrigen"), rowDetail("idOrigen"), DBNull.Value)
                                                            AbonoExist("idEmisorRecibo") = If(rowDetail.Table.Columns.Contains("idEmisorRecibo"), rowDetail("idEmisorRecibo"), DBNull.Value)
                                                            AbonoExist("idSeparacionIndemnizacion") = If(rowDetail.Table.Columns.Contains("idSeparacionIndemnizacion"), rowDetail("idSeparacionIndemnizacion"), DBNull.Value)
                                                            AbonoExist("idDepartamento") = If(rowDetail.Table.Columns.Contains("idDepartamento"), rowDetail("idDepartamento"), DBNull.Value)
                                                            AbonoExist("idPuesto") = If(rowDetail.Table.Columns.Contains("idPuesto"), rowDetail("idPuesto"), DBNull.Value)
                                                            AbonoExist(gMaestraDAL.Version) = If(rowDetail.Table.Columns.Contains(gMaestraDAL.Version), rowDetail(gMaestraDAL.Version), DBNull.Value)
                                                            AbonoExist("registroPatronal") = If(rowDetail.Table.Columns.Contains("registroPatronal"), rowDetail("registroPatronal"), DBNull.Value)
                                                            AbonoExist("fechaEmision") = If(rowDetail.Table.Columns.Contains("fechaEmision"), rowDetail("fechaEmision"), DBNull.Value)
                                                            AbonoExist("numSeguridadSocial") = If(rowDetail.Table.Columns.Contains("numSeguridadSocial"), rowDetail("numSeguridadSocial"), DBNull.Value)
                                                            AbonoExist("FechaPago") = If(rowDetail.Table.Columns.Contains("FechaPago"), rowDetail("FechaPago"), DBNull.Value)
                                                            AbonoExist("FechaInicialPago") = If(rowDetail.Table.Columns.Contains("FechaInicialPago"), rowDetail("FechaInicialPago"), DBNull.Value)
                                                            AbonoExist("FechaFinalPago") = If(rowDetail.Table.Columns.Contains("FechaFinalPago"), rowDetail("FechaFinalPago"), DBNull.Value)
                                                            AbonoExist("NumDiasPagados") = If(rowDetail.Table.Columns.Contains("NumDiasPagados"), rowDetail("NumDiasPagados"), DBNull.Value)
                                                            AbonoExist("totalPercepciones") = If(rowDetail.Table.Columns.Contains("totalPercepciones"), rowDetail("totalPercepciones"), DBNull.Value)
                                                            AbonoExist("totalDeducciones") = If(rowDetail.Table.Columns.Contains("totalDeducciones"), rowDetail("totalDeducciones"), DBNull.Value)
                                                            AbonoExist("totalOtrosPagos") = If(rowDetail.Table.Columns.Contains("totalOtrosPagos"), rowDetail("totalOtrosPagos"), DBNull.Value)
                                                            AbonoExist("idRiesgoPuesto") = If(rowDetail.Table.Columns.Contains("idRiesgoPuesto"), rowDetail("idRiesgoPuesto"), DBNull.Value)
                                                            AbonoExist("claveEntFed") = If(rowDetail.Table.Columns.Contains("claveEntFed"), rowDetail("claveEntFed"), DBNull.Value)
                                                            AbonoExist("CondicionesPago") = If(rowDetail.Table.Columns.Contains("CondicionesPago"), rowDetail("CondicionesPago"), DBNull.Value)
                                                            AbonoExist("Emisor_RegistroPatronal") = If(rowDetail.Table.Columns.Contains("Emisor_RegistroPatronal"), rowDetail("Emisor_RegistroPatronal"), DBNull.Value)
                                                            AbonoExist(CampoVersion) = If(rowDetail.Table.Columns.Contains(CampoVersion), rowDetail(CampoVersion), DBNull.Value)
                                                            AbonoExist("TipoNomina") = If(rowDetail.Table.Columns.Contains("TipoNomina"), rowDetail("TipoNomina"), DBNull.Value)
                                                            AbonoExist("ComprobanteEstatus") = If(rowDetail.Table.Columns.Contains("ComprobanteEstatus"), rowDetail("ComprobanteEstatus"), DBNull.Value)
                                                            AbonoExist("FechaInicioRelLaboral") = If(rowDetail.Table.Columns.Contains("FechaInicioRelLaboral"), rowDetail("FechaInicioRelLaboral"), DBNull.Value)
                                                            AbonoExist("Antigüedad") = If(rowDetail.Table.Columns.Contains("Antigüedad"), rowDetail("Antigüedad"), DBNull.Value)
                                                            AbonoExist("Puesto") = If(rowDetail.Table.Columns.Contains("Puesto"), rowDetail("Puesto"), DBNull.Value)
                                                            AbonoExist("Departamento") = If(rowDetail.Table.Columns.Contains("Departamento"), rowDetail("Departamento"), DBNull.Value)
                                                            AbonoExist("TipoContrato") = If(rowDetail.Table.Columns.Contains("TipoContrato"), rowDetail("TipoContrato"), DBNull.Value)
                                                            AbonoExist("TipoRegimen") = If(rowDetail.Table.Columns.Contains("TipoRegimen"), rowDetail("TipoRegimen"), DBNull.Value)
                                                            AbonoExist("PeriodicidadPago") = If(rowDetail.Table.Columns.Contains("PeriodicidadPago"), rowDetail("PeriodicidadPago"), DBNull.Value)
                                                            AbonoExist("Banco") = If(rowDetail.Table.Columns.Contains("Banco"), rowDetail("Banco"), DBNull.Value)
                                                            AbonoExist("CuentaBancaria") = If(rowDetail.Table.Columns.Contains("CuentaBancaria"), rowDetail("CuentaBancaria"), DBNull.Value)
                                                            AbonoExist("SalarioBaseCotApor") = If(rowDetail.Table.Columns.Contains("SalarioBaseCotApor"), rowDetail("SalarioBaseCotApor"), DBNull.Value)
                                                            AbonoExist("RiesgoPuesto") = If(rowDetail.Table.Columns.Contains("RiesgoPuesto"), rowDetail("RiesgoPuesto"), DBNull.Value)
                                                            AbonoExist("SalarioDiarioIntegrado") = If(rowDetail.Table.Columns.Contains("SalarioDiarioIntegrado"), rowDetail("SalarioDiarioIntegrado"), DBNull.Value)
                                                            AbonoExist("ClaveEntFed") = If(rowDetail.Table.Columns.Contains("ClaveEntFed"), rowDetail("ClaveEntFed"), DBNull.Value)
                                                            AbonoExist("Receptor_NumEmpleado") = If(rowDetail.Table.Columns.Contains("Receptor_NumEmpleado"), rowDetail("Receptor_NumEmpleado"), DBNull.Value)
                                                            AbonoExist("Receptor_CURP") = If(rowDetail.Table.Columns.Contains("Receptor_CURP"), rowDetail("Receptor_CURP"), DBNull.Value)
                                                            AbonoExist("Receptor_NumSeguridadSocial") = If(rowDetail.Table.Columns.Contains("Receptor_NumSeguridadSocial"), rowDetail("Receptor_NumSeguridadSocial"), DBNull.Value)
                                                            AbonoExist("nomina_percepciones") = If(rowDetail.Table.Columns.Contains("nomina_percepciones"), rowDetail("nomina_percepciones"), DBNull.Value)
                                                            AbonoExist("nomina_deducciones") = If(rowDetail.Table.Columns.Contains("nomina_deducciones"), rowDetail("nomina_deducciones"), DBNull.Value)
                                                            AbonoExist("nomina_otrospagos") = If(rowDetail.Table.Columns.Contains("nomina_otrospagos"), rowDetail("nomina_otrospagos"), DBNull.Value)
                                                            AbonoExist("FechaPagoOrigen") = If(rowDetail.Table.Columns.Contains("FechaPagoOrigen"), rowDetail("FechaPagoOrigen"), DBNull.Value)
                                                            ' A non-empty FechaPagoOrigen is parsed again from
                                                            ' the source row and rewritten in Formato_Fecha, in
                                                            ' the same way as FechaPago above.
                                                            If Not String.IsNullOrEmpty(AbonoExist("FechaPagoOrigen").ToString) Then AbonoExist("FechaPagoOrigen") = Convert.ToDateTime(rowDetail("FechaPagoOrigen")).ToString(Formato_Fecha)
                                                            AbonoExist("ReceptorDomicilio_Calle") = If(rowDetail.Table.Columns.Contains("ReceptorDomicilio_Calle"), rowDetail("ReceptorDomicilio_Calle"), DBNull.Value)
                                                            AbonoExist("ReceptorDomicilio_Estado") = If(rowDetail.Table.Columns.Contains("ReceptorDomicilio_Estado"), rowDetail("ReceptorDomicilio_Estado"), DBNull.Value)
                                                            AbonoExist("DepartamentoID") = If(rowDetail.Table.Columns.Contains("DepartamentoID"), rowDetail("DepartamentoID"), DBNull.Value)
                                                            AbonoExist("PuestoID") = If(rowDetail.Table.Columns.Contains("PuestoID"), rowDetail("PuestoID"), DBNull.Value)
                                                            AbonoExist("Receptor_numExterior") = If(rowDetail.Table.Columns.Contains("Receptor_numExterior"), rowDetail("Receptor_numExterior"), DBNull.Value)
                                                            AbonoExist("Receptor_numInterior") = If(rowDetail.Table.Columns.Contains("Receptor_numInterior"), rowDetail("Receptor_numInterior"), DBNull.Value)
                                                            AbonoExist("Receptor_Localidad") = If(rowDetail.Table.Columns.Contains("Receptor_Localidad"), rowDetail("Receptor_Localidad"), DBNull.Value)
                                                            AbonoExist("Receptor_codigoPostal") = If(rowDetail.Table.Columns.Contains("Receptor_codigoPostal"), rowDetail("Receptor_codigoPostal"), DBNull.Value)

                                                            AbonoExist("Certificado") = If(rowDetail.Table.Columns.Contains("Certificado"), rowDetail("Certificado"), DBNull.Value)
                                                            AbonoExist("noCertificado") = If(rowDetail.Table.Columns.Contains("noCertificado"), rowDetail("noCertificado"), DBNull.Value)

                                                            AbonoExist("Sello") = If(rowDetail.Table.Columns.Contains("Sello"), rowDetail("Sello"), DBNull.Value)
                                                            AbonoExist("cadenaOriginal") = If(rowDetail.Table.Columns.Contains("cadenaOriginal"), rowDetail("cadenaOriginal"), DBNull.Value)
                                                            AbonoExist("FacAtrAdquirente") = If(rowDetail.Table.Columns.Contains("FacAtrAdquirente"), rowDetail("FacAtrAdquirente"), DBNull.Value)
                                                            AbonoExist("subTotal") = If(rowDetail.Table.Columns.Contains("subTotal"), rowDetail("subTotal"), DBNull.Value)
                                                            AbonoExist("descuento") = If(rowDetail.Table.Columns.Contains("descuento"), rowDetail("descuento"), DBNull.Value)
                                                            AbonoExist("total") = If(rowDetail.Table.Columns.Contains("total"), rowDetail("total"), DBNull.Value)

                                                            AbonoExist(Enumeraciones.CatalogoCFDI) = If(rowDetail.Table.Columns.Contains(Enumeraciones.CatalogoCFDI), rowDetail(Enumeraciones.CatalogoCFDI), DBNull.Value)
                                                            AbonoExist("versionComplementoNomina") = If(rowDetail.Table.Columns.Contains("versionComplementoNomina"), rowDetail("versionComplementoNomina"), DBNull.Value)
                                                            AbonoExist("__uuid") = If(rowDetail.Table.Columns.Contains("__uuid"), rowDetail("__uuid"), DBNull.Value)
                                                            AbonoExist("numOrden") = If(rowDetail.Table.Columns.Contains("numOrden"), rowDetail("numOrden"), DBNull.Value)
                                                            AbonoExist("tipoIdentificacion") = If(rowDetail.Table.Columns.Contains("tipoIdentificacion"), rowDetail("tipoIdentificacion"), DBNull.Value)
                                                            AbonoExist("moneda") = If(rowDetail.Table.Columns.Contains("moneda"), rowDetail("moneda"), DBNull.Value)
                                                            AbonoExist("tipoCambio") = If(rowDetail.Table.Columns.Contains("tipoCambio"), rowDetail("tipoCambio"), DBNull.Value)
                                                            AbonoExist("Receptor_Domicilio") = If(rowDetail.Table.Columns.Contains("Receptor_Domicilio"), rowDetail("Receptor_Domicilio"), DBNull.Value)
                                                            AbonoExist(CampoFormaDePago) = If(rowDetail.Table.Columns.Contains(CampoFormaDePago), rowDetail(CampoFormaDePago), DBNull.Value)
                                                            AbonoExist("Receptor_ResidFiscal") = If(rowDetail.Table.Columns.Contains("Receptor_ResidFiscal"), rowDetail("Receptor_ResidFiscal"), DBNull.Value)
                                                            AbonoExist("Receptor_RegimenFiscal") = If(rowDetail.Table.Columns.Contains("Receptor_RegimenFiscal"), rowDetail("Receptor_RegimenFiscal"), DBNull.Value)

                                                            AbonoExist("Name_LugarExpedicion") = If(rowDetail.Table.Columns.Contains("Name_LugarExpedicion"), rowDetail("Name_LugarExpedicion"), DBNull.Value)
                                                            AbonoExist("emisorDomFiscal_Pais") = If(rowDetail.Table.Columns.Contains("emisorDomFiscal_Pais"), rowDetail("emisorDomFiscal_Pais"), DBNull.Value)
                                                            AbonoExist("emisorDomFiscal_CodigoPostal") = If(rowDetail.Table.Columns.Contains("emisorDomFiscal_CodigoPostal"), rowDetail("emisorDomFiscal_CodigoPostal"), DBNull.Value)
                                                            AbonoExist("emisorDomFiscal_Localidad") = If(rowDetail.Table.Columns.Contains("emisorDomFiscal_Localidad"), rowDetail("emisorDomFiscal_Localidad"), DBNull.Value)
                                                            AbonoExist("emisorDomFiscal_Calle") = If(rowDetail.Table.Columns.Contains("emisorDomFiscal_Calle"), rowDetail("emisorDomFiscal_Calle"), DBNull.Value)
                                                            AbonoExist("emisorDomFiscal_Estado") = If(rowDetail.Table.Columns.Contains("emisorDomFiscal_Estado"), rowDetail("emisorDomFiscal_Estado"), DBNull.Value)
                                                            AbonoExist("emisorDomFiscal_NoInterior") = If(rowDetail.Table.Columns.Contains("emisorDomFiscal_NoInterior"), rowDetail("emisorDomFiscal_NoInterior"), DBNull.Value)
                                                            AbonoExist("emisorDomFiscal_NoExterior") = If(rowDetail.Table.Columns.Contains("emisorDomFiscal_NoExterior"), rowDetail("emisorDomFiscal_NoExterior"), DBNull.Value)

                                                            AbonoExist("Const_NoInterior") = If(rowDetail.Table.Columns.Contains("Const_NoInterior"), rowDetail("Const_NoInterior"), DBNull.Value)
                                                            AbonoExist("emisorDomExpedido_Calle") = If(rowDetail.Table.Columns.Contains("emisorDomExpedido_Calle"), rowDetail("emisorDomExpedido_Calle"), DBNull.Value)
                                                            AbonoExist("emisorDomExpedido_Localidad") = If(rowDetail.Table.Columns.Contains("emisorDomExpedido_Localidad"), rowDetail("emisorDomExpedido_Localidad"), DBNull.Value)
                                                            AbonoExist("emisorDomExpedido_NoExterior") = If(rowDetail.Table.Columns.Contains("emisorDomExpedido_NoExterior"), rowDetail("emisorDomExpedido_NoExterior"), DBNull.Value)
                                                            AbonoExist("emisorDomExpedido_NoInterior") = If(rowDetail.Table.Columns.Contains("emisorDomExpedido_NoInterior"), rowDetail("emisorDomExpedido_NoInterior"), DBNull.Value)
                                                            AbonoExist("Const_LugarExpedicion") = If(rowDetail.Table.Columns.Contains("Const_LugarExpedicion"), rowDetail("Const_LugarExpedicion"), DBNull.Value)
                                                            AbonoExist("Const_CodigoPostal") = If(rowDetail.Table.Columns.Contains("Const_CodigoPostal"), rowDetail("Const_CodigoPostal"), DBNull.Value)
                                                            AbonoExist("ExpedicionFuera") = If(rowDetail.Table.Columns.Contains("ExpedicionFuera"), rowDetail("ExpedicionFuera"), DBNull.Value)
                                                            AbonoExist("UbicacionFiscal") = If(rowDetail.Table.Columns.Contains("UbicacionFiscal"), rowDetail("UbicacionFiscal"), DBNull.Value)
                                                            AbonoExist("Const_ReceptorDirFiscal") = If(rowDetail.Table.Columns.Contains("Const_ReceptorDirFiscal"), rowDetail("Const_ReceptorDirFiscal"), DBNull.Value)
                                                            AbonoExist("Receptor_UbicacionFiscal") = If(rowDetail.Table.Columns.Contains("Receptor_UbicacionFiscal"), rowDetail("Receptor_UbicacionFiscal"), DBNull.Value)
                                                            AbonoExist("Const_FormaPagoAtendidaDe") = If(rowDetail.Table.Columns.Contains("Const_FormaPagoAtendidaDe"), rowDetail("Const_FormaPagoAtendidaDe"), DBNull.Value)
                                                            AbonoExist("RegimenFiscal") = If(rowDetail.Table.Columns.Contains("RegimenFiscal"), rowDetail("RegimenFiscal"), DBNull.Value)

                                                            AbonoExist("conceptos_id") = If(rowDetail.Table.Columns.Contains("conceptos_id"), rowDetail("conceptos_id"), DBNull.Value)

                                                            AbonoExist("UsuarioActualizaStatus") = If(rowDetail.Table.Columns.Contains("UsuarioActualizaStatus"), rowDetail("UsuarioActualizaStatus"), DBNull.Value)
                                                            AbonoExist("idIncapacidad") = If(rowDetail.Table.Columns.Contains("idIncapacidad"), rowDetail("idIncapacidad"), DBNull.Value)
                                                            AbonoExist("idHorasExtras") = If(rowDetail.Table.Columns.Contains("idHorasExtras"), rowDetail("idHorasExtras"), DBNull.Value)

                                                            tAbonosRecibo.Rows.Add(AbonoExist)

                                                            gMaestraRecord.IdRecibo += 1
                                                        Next

                                                        ' For every dataset after the first, new master and
                                                        ' Abonos rows are created with AddGenericRowG from
                                                        ' ids IdMaestra - 1 and IdComprobante - 1. The
                                                        ' detail rows of the previous comprobante are then
                                                        ' cloned.
                                                        If ContadorInternoNomina > 0 Then
                                                            gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals(gMaestraRecord.BookName)).DataContent.Rows.Add(gMaestraRecord.AddGenericRowG(gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals(gMaestraRecord.BookName)).DataContent, gMaestraRecord.IdMaestra - 1))
                                                            gMaestraRecord.IdMaestra += 1
                                                            gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals("Abonos")).DataContent.Rows.Add(gMaestraRecord.AddGenericRowG(gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals("Abonos")).DataContent, gMaestraRecord.IdComprobante - 1))

                                                            ' With IdComprobante at 5, this selects the detail
                                                            ' rows whose comprobante id is 4. Each one is copied
                                                            ' column by column into a new row whose idcomp is
                                                            ' rewritten to 5.
                                                            Dim rowsAbonosDetail As DataRow() = gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals("AbonosDetail")).DataContent.Select($"{gMaestraDAL.IdComprobanteColumnName} = {gMaestraRecord.IdComprobante - 1}")

                                                            For rowDetailIndex As Integer = 0 To rowsAbonosDetail.Length - 1 Step 1
                                                                Dim rowUnidadCLAVESAT = rowsAbonosDetail(rowDetailIndex)
                                                                Dim rowNewAbonosDetail = gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals("AbonosDetail")).DataContent.NewRow

                                                                Dim variableColuns As DataColumn
                                                                For Each variableColuns In gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals("AbonosDetail")).DataContent.Columns
                                                                    rowNewAbonosDetail(variableColuns.ColumnName) = rowUnidadCLAVESAT(variableColuns.ColumnName)
                                                                Next

                                                                gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals("AbonosDetail")).DataContent.Rows.Add(rowNewAbonosDetail)
                                                                gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals("AbonosDetail")).DataContent.Rows(gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals("AbonosDetail")).DataContent.Rows.Count - 1).BeginEdit()
                                                                gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals("AbonosDetail")).DataContent.Rows(gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals("AbonosDetail")).DataContent.Rows.Count - 1)("idcomp") = gMaestraRecord.IdComprobante
                                                                gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals("AbonosDetail")).DataContent.Rows(gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals("AbonosDetail")).DataContent.Rows.Count - 1).EndEdit()
                                                            Next

                                                            ' After the increment, Rows(IdComprobante - 1) is
                                                            ' the Abonos row just added, as long as row position
                                                            ' equals id. That row gets the master id IdMaestra -
                                                            ' 1 and the UUID followed by the dataset number, for
                                                            ' example XYZ_1.
                                                            gMaestraRecord.IdComprobante += 1

                                                            gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals("Abonos")).DataContent.Rows(gMaestraRecord.IdComprobante - 1).BeginEdit()
                                                            gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals("Abonos")).DataContent.Rows(gMaestraRecord.IdComprobante - 1)(gMaestraDAL.IdMaestraColumnName) = gMaestraRecord.IdMaestra - 1
                                                            gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals("Abonos")).DataContent.Rows(gMaestraRecord.IdComprobante - 1)(CampoUUID) = String.Format("{0}_{1}", GuardataInfo.uuid, ContadorInternoNomina.ToString)
                                                            gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals("Abonos")).DataContent.Rows(gMaestraRecord.IdComprobante - 1).EndEdit()
                                                        End If

                                                        'Actualiza el row del maestra enviado al inicio solo para actualizar datos
                                                        gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals(gMaestraRecord.BookName)).DataContent.Rows(gMaestraRecord.IdMaestra - 1).BeginEdit()
                                                        ' The master row at IdMaestra - 1 takes the header
                                                        ' UUID, the first concept's description, and the
                                                        ' payment date and payroll type worked out above.
                                                        ' FechaPago is an empty string when the header had
                                                        ' none.
                                                        gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals(gMaestraRecord.BookName)).DataContent.Rows(gMaestraRecord.IdMaestra - 1)(TipoNombresFacturas.UUID.ToString) = UUIDHeaderNomina
                                                        gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals(gMaestraRecord.BookName)).DataContent.Rows(gMaestraRecord.IdMaestra - 1)(TipoMaestra.Descripcion.ToString) = comprobanteNomina.Conceptos(0).descripcion
                                                        gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals(gMaestraRecord.BookName)).DataContent.Rows(gMaestraRecord.IdMaestra - 1)("FechaPago") = StrFechaPago
                                                        gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals(gMaestraRecord.BookName)).DataContent.Rows(gMaestraRecord.IdMaestra - 1)("TipoNomina") = StrTipoNomina
                                                        ' For later datasets, CampoUUID is set after the
                                                        ' header UUID to GuardataInfo.uuid followed by the
                                                        ' dataset number.
                                                        If ContadorInternoNomina > 0 Then
                                                            gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals(gMaestraRecord.BookName)).DataContent.Rows(gMaestraRecord.IdMaestra - 1)(CampoUUID) = String.Format("{0}_{1}", GuardataInfo.uuid, ContadorInternoNomina.ToString)
                                                        End If
                                                        gMaestraRecord.BooksList.Find(Function(f) f.TableName.Equals(gMaestraRecord.BookName)).DataContent.Rows(gMaestraRecord.IdMaestra - 1).EndEdit()

                                                        ContadorInternoNomina += 1
                                                    Next
                                                End If
                                            End If

                                            ' This is reached only when every earlier step of the
                                            ' file succeeded. A non-empty ListaUUIDSInsertar is
                                            ' what allows the batch insert to run.
                                            ListaUUIDSInsertar.Add(UUIDActual)

                                            'PROCESO PARA CARGAR LA INFORMACION DEL ANEXO DE COMERCIO EXTERIOR 
                                            Dim bookAdditionalComponent As New CLS_AdditionalComponentsBAL
                                            Dim dataBooksCFDIRelacionados As CLS_BookDataset
                                            Dim dataBooksComercioExterior As CLS_BookDataset
                                            Dim dataBooksComercioExteriorMercancia As CLS_BookDataset
                                            Dim dataBooksMercanciasDescripcionEspecifica As CLS_BookDataset
                                            Dim dataBooksImpuestosTradicional As CLS_BookDataset
                                            Dim dataBooksImpuestosLocales As CLS_BookDataset

                                            Try
                                                ' Any exception from the additional books is ignored
                                                ' here, so it never marks the file as failed.
                                                bookAdditionalComponent.FillAdditionalBooks(GuardataInfo.Origen, rutaArchivoXML, dataBooksCFDIRelacionados, dataBooksComercioExterior, dataBooksComercioExteriorMercancia, dataBooksMercanciasDescripcionEspecifica, dataBooksImpuestosLocales, dataBooksImpuestosTradicional)
                                            Catch ex As Exception

                                            End Try

                                            ' XMLImportados is a quoted, comma-separated list of
                                            ' file paths, such as 'a.xml','b.xml'. It is a class
                                            ' field that this method appends to without clearing.
                                            If String.IsNullOrEmpty(XMLImportados) Then
                                                XMLImportados &= String.Format("'{0}'", RowXMLInfo(Popular_XMLFile))
                                            Else
                                                XMLImportados &= String.Format(",'{0}'", RowXMLInfo(Popular_XMLFile))
                                            End If
                                        Else
                                            ' A file that fails IsValid ends here, after the
                                            ' duplicate and stored-record checks have already
                                            ' passed.
                                            Throw New Exception("El archivo XML no es válido.")
                                        End If

                                    Catch ex As Exception
                                        ' The message is cut to 100 characters by StringLimit,
                                        ' which adds " ...", and then escaped. The text tests in
                                        ' the Finally block only work when their phrase falls
                                        ' within that limit. "La Factura ya existe en la BD" has
                                        ' 29 characters and does.
                                        RespuestaVal = Funciones.sqlEscape(Funciones.StringLimit(ex.Message, 100, " ...")) 'Limitar a 100 caracteres
                                        ' RowXMLInfo is still Nothing when the exception came
                                        ' before GetXmlFileInfo returned. A blank row with the
                                        ' file path and status 2 then gives the Finally block
                                        ' something to log.
                                        If RowXMLInfo Is Nothing Then
                                            RowXMLInfo = dt_bitacora.NewRow()
                                            RowXMLInfo(Popular_XMLFile) = rowFile(CLS_IoXMLBAL.NombreArchivo)
                                            RowXMLInfo(Popular_Estatus) = 2
                                        End If
                                        RowXMLInfo(CampoMensaje) = RespuestaVal
                                    Finally
                                        ' "P" stays as the status of every failed file. Only an
                                        ' empty RespuestaVal, meaning no exception, turns it into
                                        ' Success.
                                        detailLOG.Status = "P"

                                        If String.IsNullOrEmpty(RespuestaVal) Then
                                            RowXMLInfo(CampoMensaje) = "Los datos del XML se cargaron satisfactoriamente."
                                            detailLOG.Status = EstatusInfo.Success.ToString
                                            ListXMLImport.Add(RowXMLInfo(Popular_XMLFile))
                                        Else
                                            'Solo agrega un error, cuando es NUEVO.
                                            If RespuestaVal.Contains("Error está intentando duplicar una entrada para el XML Anterior") Then
                                                ' XLMErrorImport receives only files whose message
                                                ' contains the duplicate-entry phrase, in the same
                                                ' quoted list form as XMLImportados.
                                                If String.IsNullOrEmpty(XLMErrorImport) Then
                                                    XLMErrorImport &= String.Format("'{0}'", RowXMLInfo(Popular_XMLFile))
                                                Else
                                                    XLMErrorImport &= String.Format(",'{0}'", RowXMLInfo(Popular_XMLFile))
                                                End If
                                            End If

                                            'Solo agrega cuando es ya en la BD. No salió archivo erróneo.
                                            If RespuestaVal.Contains("La Factura ya existe en la BD") Then
                                                ' Files already stored in the database also join
                                                ' XMLImportados, so the returned list covers both
                                                ' new imports and files found to exist.
                                                If String.IsNullOrEmpty(XMLImportados) Then
                                                    XMLImportados &= String.Format("'{0}'", RowXMLInfo(Popular_XMLFile))
                                                Else
                                                    XMLImportados &= String.Format(",'{0}'", RowXMLInfo(Popular_XMLFile))
                                                End If
                                            End If

                                            ' Each failed file, whatever its cause, joins
                                            ' ListXMLError and adds to NumError.
                                            ListXMLError.Add(RowXMLInfo(Popular_XMLFile))
                                            Me.BitacoraInfo.NumError += 1
                                        End If

                                        ' The detail message is taken before the catalog step. If
                                        ' that step fails, it replaces CampoMensaje, but the
                                        ' change reaches only the SavesXMLStatus callback, not the
                                        ' detail entry.
                                        detailLOG.Mensaje = RowXMLInfo(CampoMensaje)
                                        Me.BitacoraDetails.Add(detailLOG)

                                        ' AndAlso tests IsDBNull first, which matters for blank
                                        ' rows made in the Catch, where the column is DBNull. The
                                        ' six auto-import flags are passed in a fixed order:
                                        ' client, supplier, worker, products, supplier products,
                                        ' worker products.
                                        If Not IsDBNull(RowXMLInfo(CampoMensajeEstatus)) AndAlso Not String.IsNullOrEmpty(RowXMLInfo(CampoMensajeEstatus)) Then
                                            Try
                                                Dim CatalogosDefault As New List(Of Boolean)
                                                CatalogosDefault.Add(generalConfigInfo.AutoImportClient)
                                                CatalogosDefault.Add(generalConfigInfo.AutoImportSupplier)
                                                CatalogosDefault.Add(generalConfigInfo.AutoImportTrabajador)
                                                CatalogosDefault.Add(generalConfigInfo.AutoImportProducts)
                                                CatalogosDefault.Add(generalConfigInfo.AutoImportSupplierProducts)
                                                CatalogosDefault.Add(generalConfigInfo.AutoImportTrabajadorProducts)

                                                Dim bookAdditionalComponent As New CLS_AdditionalComponentsBAL
                                                bookAdditionalComponent.FillAdditionalBooks(RowXMLInfo(CampoMensajeEstatus), RowXMLInfo(CadenaOriginal), CatalogosDefault)
                                            Catch ex As Exception
                                                RowXMLInfo(CampoMensaje) = ex.ToString
                                            End Try
                                        End If
                                        Try
                                            ' The file named by the CadenaOriginal column is
                                            ' deleted, and any exception from the delete is
                                            ' ignored.
                                            System.IO.File.Delete(RowXMLInfo(CadenaOriginal))
                                        Catch ex As Exception

                                        End Try

                                        ' With ShowAll, IntValue is the zero-based position of
                                        ' this file among all files processed in the call.
                                        ' Otherwise it is always 0.
                                        If ShowAll Then
                                            Callback.FireEvent(New CLS_BackgroundResponseInfo() With {
                                                      .StepCustom = "SavesXMLStatus",
                                                      .IntValue = contArchivos - 1,
                                                      .StrValue = RowXMLInfo(Popular_Estatus),
                                                      .MssgGral = RowXMLInfo(CampoMensaje)
                                                  })
                                        Else
                                            Callback.FireEvent(New CLS_BackgroundResponseInfo() With {
                                                          .StepCustom = "SavesXMLStatus",
                                                          .IntValue = 0,
                                                          .StrValue = RowXMLInfo(Popular_Estatus),
                                                          .MssgGral = RowXMLInfo(CampoMensaje)
                                                      })
                                        End If
                                    End Try
                                    ' The counter advances for failed files too, which keeps
                                    ' contArchivos - 1 equal to the number of work rows handled
                                    ' across all batches.
                                    contArchivos += 1
                                Next

                                Dim MsgError As String
                                Try
                                    ' An exception from InsertBooksG is turned into its message,
                                    ' so the check that follows handles both a returned message
                                    ' and a thrown one the same way.
                                    MsgError = If(ListaUUIDSInsertar.Count > 0, gMaestraRecord.InsertBooksG, String.Empty)
                                Catch ex As Exception
                                    MsgError = ex.Message
                                End Try

                                If String.IsNullOrEmpty(MsgError) Then
                                    ' When SAT validation is on, VerificaStatusSAT runs for each
                                    ' row of tGenericCargos, the table registered first in each
                                    ' batch's BooksList.
                                    If generalConfigInfo.ValidarEstatusSAT Then
                                        For Each myRow As DataRow In tGenericCargos.Rows
                                            VerificaStatusSAT(myRow)
                                        Next
                                    End If
                                Else
                                    ' A failed insert leaves the remaining batches unprocessed.
                                    ' The exception reaches the outer Catch, and the log is still
                                    ' completed and saved by the Finally block.
                                    Throw New Exception(MsgError)
                                End If

                                ' This end test compares processed rows with accepted files. With
                                ' 10 files, one unreadable UUID and one repeat, contError is 2 and
                                ' tBitacora holds 8 rows, so contArchivos ends at 9 and 10 - 2 = 9
                                ' - 1 ends the pass.
                                If (DicFiles.Count - contError) = (contArchivos - 1) Then
                                    TerminarProceso = True
                                End If
                            Next
                        Loop

                    End If
                    ' The UUIDs are joined with plain commas and the whole text is wrapped in one
                    ' pair of quotes. For UUIDs A and B, the argument is therefore 'A,B'.
                    If ListaUUIDSImportados.Count > 0 Then
                        Dim listUUIDCadena As String = String.Join(",", ListaUUIDSImportados)
                        gmaestraBAL.UpdateStatus_UUIDs("'" & listUUIDCadena & "'")
                    End If
                    Return XMLImportados
                End If

            Catch ex As Exception
                ' Any exception escaping the batches, including the wrapped insert message, is
                ' rethrown with the Spanish import prefix. The original exception is kept only
                ' through its message.
                Throw New Exception($"Hubo un error al importar un archivo XML: {ex.Message}")
            Finally
                ' This Finally runs on success and on failure alike, so the log always receives
                ' its details and termination time.
                If Me.BitacoraInfo IsNot Nothing Then
                    Me.BitacoraInfo.details = Me.BitacoraDetails
                    If Me.BitacoraDetails IsNot Nothing AndAlso Me.BitacoraDetails.Count > 0 Then
                        ' Replaces the running NumError with the searched files less the details
                        ' whose Status is EstatusInfo.Success, so files without a usable UUID, which
                        ' have no detail, count as errors. NumImportados is derived from it.
                        Me.BitacoraInfo.NumError = Me.BitacoraInfo.NumBuscados - Me.BitacoraDetails.FindAll(Function(f) f.Status = EstatusInfo.Success.ToString).Count
                        ' With NumBuscados 10 and 6 Success details, NumError becomes 4 and
                        ' NumImportados becomes 6. When no detail exists, both keep their running
                        ' values.
                        Me.BitacoraInfo.NumImportados = Me.BitacoraInfo.NumBuscados - Me.BitacoraInfo.NumError
                    End If
                    Me.BitacoraInfo.FechaTerminacion = DateTime.Now

                    ' The log is saved only when the GuardarBitacora member is set. The callback
                    ' announces the save first, because Save runs in the same call.
                    If GuardarBitacora Then
                        Callback.FireEvent(New CLS_BackgroundResponseInfo() With {
                                                .StepCustom = "Procesando archivo..",
                                                .MssgGral = "Guardando Bitacora de importación.. ",
                                                .MssgDet = "Espere un momento.."})
                        Dim bitacoraBAL As New CLS_BitacoraMultiempresa_BAL
                        bitacoraBAL.Save(Me.BitacoraInfo)
                    End If
                End If
            End Try
        End Function

    End Class

End Namespace

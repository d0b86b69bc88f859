Imports System.Data.SqlClient
Imports CFDLib.Entities
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Complementos
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Multiempresa
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.Multiempresa
Imports LORVAVEX.PROCNASA

Namespace BusinessLayer
    Partial Public Class CLS_IoXMLBAL
        ''' <summary>
        ''' Imports files in chunks of 1000 and returns the accumulated names of imported files and
        ''' duplicates in XMLImportados. MoveXML only chooses whether the configured error and
        ''' processed paths are used; otherwise both paths are empty strings. Any failure outside
        ''' the per-file handling is rethrown with the method name prefixed, and the import log is
        ''' completed in Finally in every case.
        ''' </summary>
        Public Function ImportarXMLBULK(ByVal Callback As BackgroundTask.CLS_BackgroundCallBack, ByVal Files As List(Of IO.FileInfo), ByVal MoveXML As Boolean, Optional ByVal ShowAll As Boolean = True) As String
            ' NewRowX is the current file's grid row, shared by the per-file Try, Catch and
            ' Finally. It is set back to Nothing at the start of each file, so Catch can tell
            ' whether GetXmlFileInfo produced a row before the failure.
            Dim NewRowX As DataRow = Nothing
            ' This method never assigns these six book datasets. They are only handed, as they
            ' stand, to FillAdditionalBooks in the success path of each file.
            Dim TableClientes As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset = Nothing
            Dim TableProveedor As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset = Nothing
            Dim TableTransportistas As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset = Nothing
            Dim TableConcepto As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset = Nothing
            Dim TableTransp As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset = Nothing
            Dim TableProduc As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset = Nothing
            ' This schema is the template GetXmlFileInfo uses to build each file's row.
            Dim MaestraTable As DataTable = GetTableSchema()

            ' Everything below runs inside this Try, including the error text returned by the
            ' insert. Any exception that gets here leaves the method through the wrapping Catch,
            ' after the Finally has completed the log.
            Try
                ' Holds the path of the file being processed. It is set per file before IsValid,
                ' and the loaders and nomina builders read it.
                Dim rutaArchivo As String = String.Empty
                ' Takes MaestraInf.uuid once the object is built and is then added to Referencias.
                ' For a 3.3 payment document it is read before the payment loop adds suffixes, so
                ' it holds the base UUID.
                Dim UUID As String = String.Empty
                ' This is the exit flag of the While loop. It becomes True only when the rows
                ' handled so far match the files that had a usable UUID.
                Dim Realiza As Boolean = False
                ' One instance is reused for every file. Its XML text is set before the first
                ' comprobante object is built, and CreategMaestraObject then replaces the whole
                ' object in both version branches.
                Dim MaestraInf As New CLS_gMaestraInfo()
                ' MaestraBAL is used only to fetch empty table schemas by book name, and
                ' optionally by a detail name.
                Dim MaestraBAL As New BusinessLayer.CLS_gMaestraBAL()
                ' This instance supplies the master book name, the existing-UUID lookup and the
                ' tax and payment readers for every chunk. The rows to insert go into each chunk's
                ' own TransInfo, not into this object.
                Dim MaestraDAL As New CLS_gMaestraDAL

                ' rpeDAL is used only for its BookName and BookDetailName, which name the
                ' comprobante header and detail books.
                Dim rpeDAL As CLS_gComprobanteDAL = New CLS_gComprobanteDAL()
                ' The company record is read once per call. Its Rfc goes into the log header and
                ' into every detail entry.
                Dim db As New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL()
                Dim dbInfo As New CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo()
                ' The CLS_CompaniaInfo built on the line above is replaced at once by the returned
                ' object.
                dbInfo = db.GetCompaniaInfo()

                ' Referencias collects the UUID of each file whose rows were built without error.
                ' Whether it has entries decides whether a chunk calls InsertBooksG.
                Dim Referencias As New List(Of String)
                ' The schema tables are fetched once for the whole run. Each chunk registers them
                ' again with its own CLS_gMaestraDAL.
                Dim TablaMaestra As DataTable = MaestraBAL.GetTableSchemaG(MaestraDAL.BookName)
                ' The comprobante header and detail schemas are both fetched under
                ' rpeDAL.BookName. The detail uses the "Detalle" qualifier, and it is registered
                ' later under BookDetailName.
                Dim TablaConta As DataTable = MaestraBAL.GetTableSchemaG(rpeDAL.BookName)
                Dim TableContaDeta As DataTable = MaestraBAL.GetTableSchemaG(rpeDAL.BookName, "Detalle")

                ' Each of these schemas is registered for every chunk with a literal book name.
                ' The names passed to AddDTToProcessG must keep matching the ones requested here.
                Dim TableExtrangerList As DataTable = MaestraBAL.GetTableSchemaG("EXTRANJEROS")
                Dim TableOperacion As DataTable = MaestraBAL.GetTableSchemaG("OPERACION")
                Dim TableComponente As DataTable = MaestraBAL.GetTableSchemaG("COMPONENTE")
                Dim TablePago As DataTable = MaestraBAL.GetTableSchemaG("PAGOS")
                Dim TableConceptoPago As DataTable = MaestraBAL.GetTableSchemaG("CONCEPTO-PAGOS")
                Dim TabLocalOperacion As DataTable = MaestraBAL.GetTableSchemaG("LOCAL-OPERACION")
                Dim TableTerceroNac As DataTable = MaestraBAL.GetTableSchemaG("TERCERO-NACIONAL")
                Dim TableTerceroExt As DataTable = MaestraBAL.GetTableSchemaG("TERCERO-EXTERIOR")
                ' TableNomina gets rows in two ways. It is registered as the "NOMINA" book, and
                ' the nomina code below also adds rows to it directly for every receipt.
                Dim TableNomina As DataTable = MaestraBAL.GetTableSchemaG("NOMINA")
                Dim TableBitacora As DataTable = MaestraBAL.GetTableSchemaG("BITACORA")
                Dim TableZonasEspeciales As DataTable = MaestraBAL.GetTableSchemaG("ZONAS-ESPECIALES")
                Dim TableVigenciasImp As DataTable = MaestraBAL.GetTableSchemaG("VIGENCIA-IMP")
                ' These three stay Nothing unless the license setting matches. The same condition
                ' guards their registration, so both checks must change together.
                Dim TableRepreLegal As DataTable = Nothing
                Dim TableAsociadas As DataTable = Nothing
                Dim TableRepreAcci As DataTable = Nothing
                ' This compares the connection license setting with a fixed value. Only when they
                ' are equal are the three extra schemas fetched.
                If [GLOBAL].CONFIG.CONN_STRING_LICENSE = "ZALVEZO" Then
                    TableRepreLegal = MaestraBAL.GetTableSchemaG("REPRESENTANTE")
                    TableAsociadas = MaestraBAL.GetTableSchemaG("ASOCIADAS")
                    ' This is the "ASOCIADAS" detail schema. It is registered under the book name
                    ' "RESPRESENTANTE ACCIO", not under "ASOCIADAS".
                    TableRepreAcci = MaestraBAL.GetTableSchemaG("ASOCIADAS", "Detalle")
                End If
                ' These two schemas are fetched under every license value and always registered
                ' after the optional three.
                Dim TableInstrumEstruc As DataTable = MaestraBAL.GetTableSchemaG("INSTRUMENTO-ESTRUCT")
                Dim TableEstaCuentas As DataTable = MaestraBAL.GetTableSchemaG("ESTADO-CUENTAS")
                ' dtControlListaImport holds the path and UUID of the files in the current chunk
                ' and is cleared at the start of each chunk.
                Dim dtResultadoLista As New DataTable
                ' Columns added by name alone are String-typed. Path and UUID are therefore stored
                ' and read back as text through CStr.
                Dim dtControlListaImport As New DataTable
                dtControlListaImport.Columns.Add("Archivo")
                dtControlListaImport.Columns.Add("UUID")

                ' The log object can survive from an earlier call. Its dates are set only when it
                ' is created here, and NumBuscados accumulates.
                If BitacoraInfo Is Nothing Then
                    ' BitacoraInfo and BitacoraDetails are members. They are created only when
                    ' missing, so a second call adds to the same log and detail list.
                    BitacoraInfo = New CLS_BitacoraMultiempresa_Info()
                    BitacoraInfo.FechaEjecucion = Date.Now() ' failsave
                    BitacoraInfo.FechaInicio = Date.Now() ' failsave
                    BitacoraInfo.FechaFin = Date.Now() ' failsave
                End If
                ' The company RFC is written on every call, so the log always carries the company
                ' read during the latest call.
                BitacoraInfo.RFC = dbInfo.Rfc
                ' Files.Count is read here, before the Nothing check below. A Nothing list
                ' therefore raises at this point and leaves through the outer Catch. A list of
                ' 2500 files adds 2500 to the searched count.
                BitacoraInfo.NumBuscados += Files.Count
                ' Detail entries added in the per-file Finally go into this list. The outer
                ' Finally copies it into the log and counts its successful entries.
                If BitacoraDetails Is Nothing Then BitacoraDetails = New List(Of CLS_BitacoraMultiempresa_Info.detailsInfo)

                ' When Files is empty, no Return statement runs and execution falls through to the
                ' end of the function. The result is then Nothing, the default String value, and
                ' the Finally still completes the log.
                If Not Files Is Nothing Then
                    If Files.Count > 0 Then
                        ' The general configuration is read once per call. It supplies the date
                        ' type, the move paths, the auto-import flags and the switch for the tax
                        ' authority status check.
                        Dim CFG = New BusinessLayer.CLS_GeneralConfigBAL().GetGeneralConfig()
                        ' IIf returns Object, so these values are converted to String on
                        ' assignment.
                        Dim rutaError As String = IIf(MoveXML, CFG.ImportErrorPath, String.Empty)
                        Dim rutaImportado As String = IIf(MoveXML, CFG.ImportProcesedPath, String.Empty)

                        Dim TrasInf As New CLS_gTrasladosInfo()
                        Dim RetInf As New CLS_gRetencionesInfo()
                        ' FileNumber starts at 1 and grows by one for each row handled, across all
                        ' chunks. It drives the progress text, the ShowAll UI row index and the
                        ' completion test.
                        Dim FileNumber As Integer = 1
                        ' sUUIDsIN keeps every UUID seen so far in this call. It serves both as
                        ' the duplicate filter within the run and as the argument of the
                        ' existing-UUID query.
                        Dim sUUIDsIN As String = String.Empty
                        ' ErrorCount counts two cases: files whose UUID could not be read, and
                        ' files whose UUID already appeared earlier in this call. Neither case
                        ' gets a row in the chunk list.
                        Dim ErrorCount As Integer = 0

                        If Files.Count > 0 Then
                            ' Realiza is set at the end of each chunk, but the While tests it only
                            ' after the inner For has walked every chunk.
                            While Realiza = False
                                ' Work is done in chunks of 1000 files. Each chunk collects UUIDs,
                                ' queries which exist, builds rows into a fresh set of books and
                                ' inserts them with one InsertBooksG call.
                                For i As Integer = 0 To Files.Count - 1 Step 1000
                                    ' Clear removes the rows and keeps the two columns. Only the
                                    ' files of this chunk are then processed below.
                                    dtControlListaImport.Clear()
                                    ' iU runs at most 1000 times. The early exit below ends it for
                                    ' the last, shorter chunk.
                                    For iU As Integer = 0 To 999
                                        ' The last chunk can be shorter; with 2500 files the chunk
                                        ' at 2000 stops at iU = 500. The progress event below
                                        ' fires after this check.
                                        If i + iU = Files.Count Then Exit For
                                        ' The search progress counts every file, including those
                                        ' later skipped for a missing or repeated UUID. For
                                        ' example, the first file of the chunk at 1000 reports
                                        ' "Documento 1001 de N".
                                        Callback.FireEvent(New BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "ConsultarNombreMaestro", .MssgGral = "Buscando Documento ", .MssgDet = String.Format("Documento {0} de {1}", i + iU + 1, Files.Count)})
                                        ' The file is taken by absolute position. This relies on
                                        ' the Files list not changing while the loop runs.
                                        Dim fInfo = Files.Item(i + iU)

                                        ' A file whose UUID cannot be read is only counted in
                                        ' ErrorCount. It gets no row, no UI update and no detail
                                        ' entry in the log.
                                        Dim UUIDArchivo = GetUUID(fInfo.FullName)
                                        If String.IsNullOrEmpty(UUIDArchivo) Then
                                            ErrorCount += 1
                                        Else
                                            ' The search text has quotes on both sides, so it
                                            ' matches only a whole entry. For example, 'AB' is not
                                            ' found inside 'XAB', but it is found in 'XY', 'AB'.
                                            ' Because the list spans the whole call, a repeated
                                            ' UUID is caught even across chunks.
                                            If Not sUUIDsIN.Contains("'" & UUIDArchivo.Replace("'", "''") & "'") Then
                                                ' Only files that pass both checks get a row here.
                                                ' Each row is handled once by the import loop below.
                                                Dim newrow2 As DataRow = dtControlListaImport.NewRow()
                                                newrow2("Archivo") = fInfo.FullName
                                                newrow2("UUID") = UUIDArchivo
                                                dtControlListaImport.Rows.Add(newrow2)
                                                If String.IsNullOrEmpty(sUUIDsIN) Then
                                                    ' The UUIDs form a quoted, comma-separated list for
                                                    ' an SQL IN clause, with single quotes doubled. For
                                                    ' example, ab'c becomes 'ab''c'. The list is never
                                                    ' reset, so each chunk's query also covers the UUIDs
                                                    ' of earlier chunks.
                                                    sUUIDsIN = "'" & newrow2("UUID").ToString().Replace("'", "''") & "'"
                                                Else
                                                    sUUIDsIN += ", '" & newrow2("UUID").ToString().Replace("'", "''") & "'"
                                                End If
                                            Else
                                                ' A UUID seen earlier in this call is counted as an
                                                ' error and never processed a second time.
                                                ErrorCount += 1
                                            End If
                                        End If

                                    Next

                                    ' This sets NumError to the running ErrorCount for each chunk.
                                    ' Per-file failures then raise it, and the outer Finally
                                    ' recomputes it whenever any detail exists.
                                    BitacoraInfo.NumError = ErrorCount
                                    ' The result holds the UUIDs that are already stored. The
                                    ' per-file duplicate test filters it by its UUID column.
                                    dtResultadoLista = MaestraDAL.GetListaUUIDG(sUUIDsIN)

                                    ' A new CLS_gMaestraDAL is built for each chunk. Its books and
                                    ' Id counters collect rows for all files of the chunk until
                                    ' InsertBooksG writes them.
                                    Dim TransInfo As New CLS_gMaestraDAL

                                    ' TransInfo exists only for this chunk. Everything registered
                                    ' and counted in this block belongs to the single InsertBooksG
                                    ' call at the end of the chunk.
                                    With TransInfo
                                        ' A fresh list for each chunk. Later code finds its books
                                        ' by comparing Nodo with a book name, so each book name
                                        ' must appear once.
                                        .BooksList = New List(Of CLS_gMaestraDAL.GuardataBooks)
                                        ' The master book is registered under MaestraDAL.BookName.
                                        ' Later lookups search for TransInfo.BookName, so they
                                        ' find this entry only when both instances report the same
                                        ' name.
                                        .BooksList.Add(.AddDTToProcessG(TablaMaestra, MaestraDAL.BookName))
                                        ' The header book is registered under rpeDAL.BookName. The
                                        ' nomina cloning code finds it by that same name.
                                        .BooksList.Add(.AddDTToProcessG(TablaConta, rpeDAL.BookName))
                                        ' The detail book is registered under BookDetailName,
                                        ' which is the name the clone code searches for when it
                                        ' copies detail rows.
                                        .BooksList.Add(.AddDTToProcessG(TableContaDeta, rpeDAL.BookDetailName))
                                        .BooksList.Add(.AddDTToProcessG(TableExtrangerList, "EXTRANJEROS"))
                                        .BooksList.Add(.AddDTToProcessG(TableOperacion, "OPERACION"))
                                        .BooksList.Add(.AddDTToProcessG(TableComponente, "COMPONENTE"))
                                        .BooksList.Add(.AddDTToProcessG(TablePago, "PAGOS"))
                                        .BooksList.Add(.AddDTToProcessG(TableConceptoPago, "CONCEPTO-PAGOS"))
                                        .BooksList.Add(.AddDTToProcessG(TabLocalOperacion, "LOCAL-OPERACION"))
                                        .BooksList.Add(.AddDTToProcessG(TableTerceroNac, "TERCERO-NACIONAL"))
                                        ' The NOMINA book gets TableNomina. The nomina code adds
                                        ' rows directly to that table object and not through
                                        ' BuildDataBooksG.
                                        .BooksList.Add(.AddDTToProcessG(TableNomina, "NOMINA"))
                                        .BooksList.Add(.AddDTToProcessG(TableTerceroExt, "TERCERO-EXTERIOR"))
                                        .BooksList.Add(.AddDTToProcessG(TableBitacora, "BITACORA"))
                                        .BooksList.Add(.AddDTToProcessG(TableZonasEspeciales, "ZONAS-ESPECIALES"))
                                        .BooksList.Add(.AddDTToProcessG(TableVigenciasImp, "VIGENCIA-IMP"))

                                        ' This repeats the license test used when the schemas were
                                        ' fetched. With a different value the three tables are
                                        ' Nothing and are not registered.
                                        If [GLOBAL].CONFIG.CONN_STRING_LICENSE = "ZALVEZO" Then

                                            .BooksList.Add(.AddDTToProcessG(TableRepreLegal, "REPRESENTANTE"))
                                            .BooksList.Add(.AddDTToProcessG(TableAsociadas, "ASOCIADAS"))
                                            .BooksList.Add(.AddDTToProcessG(TableRepreAcci, "RESPRESENTANTE ACCIO"))

                                        End If

                                        ' These two books are registered under every license
                                        ' value, after the optional ones.
                                        .BooksList.Add(.AddDTToProcessG(TableInstrumEstruc, "INSTRUMENTO-ESTRUCT"))
                                        .BooksList.Add(.AddDTToProcessG(TableEstaCuentas, "ESTADO-CUENTAS"))


                                        ' All counters start at zero for each chunk. They serve as
                                        ' row positions and link keys (fk_maestra, fk_id,
                                        ' IdRecibo) between books within the chunk.
                                        .IdMaestra = 0
                                        .IdComprobante = 0
                                        .IdImpuestoTras = 0
                                        .IdImpuestoRet = 0
                                        .IdPago = 0
                                        .IdPagoDocto = 0
                                        .IdPagoImpuesto = 0
                                        .IdPagoRet = 0
                                        .IdPagoTras = 0
                                        .IdRecibo = 0
                                        .IdBitacora = 0
                                        .IdComercioExterior = 0
                                        .IdComercioExteriorMercancia = 0
                                        .IdMercanciaDescripcionEspecifica = 0
                                        .IdFileAttach = 0
                                        .IdDetalleComprobante = 0
                                        .IdImpuestoProducto = 0
                                        .IdFileAttach = 0
                                    End With

                                    ' Every failure inside a file goes to Catch as a message.
                                    ' Finally always logs a detail, updates the counters and
                                    ' refreshes the UI row, so one bad file never stops the chunk.
                                    For Each sRow As DataRow In dtControlListaImport.Rows
                                        ' An empty message after the per-file Try means success.
                                        ' Catch fills it, and Finally branches on it.
                                        Dim message As String = String.Empty
                                        ' Each file with a usable UUID gets exactly one detail
                                        ' entry. Finally adds it to the log whatever the outcome.
                                        Dim Alta As New CLS_BitacoraMultiempresa_Info.detailsInfo
                                        Try
                                            ' The detail fields are filled before any parsing. A
                                            ' failure later still leaves a detail with file, user,
                                            ' date, RFC and UUID.
                                            Alta.Archivo = CStr(sRow.Item("Archivo"))
                                            Alta.RealizadoPor = [GLOBAL].gUsuario.Nombre
                                            Alta.FechaCreacion = Date.Now
                                            Alta.RFCEmpresa = dbInfo.Rfc
                                            Alta.UUID = CStr(sRow.Item("UUID"))

                                            ' This reset matters because GetXmlFileInfo may throw.
                                            ' Catch then sees Nothing and builds a minimal row
                                            ' from the schema.
                                            NewRowX = Nothing
                                            'Se obtienen los datos generales del XML que no tienen que ver con el contenido del comprobante
                                            NewRowX = GetXmlFileInfo(CFG.TipoFecha, CStr(sRow.Item("Archivo")), rutaError, MaestraTable, Nothing, False)
                                            ' Estructura is normalized so the Finally block treats
                                            ' a missing value as "nothing to fill".
                                            If NewRowX.Item("Estructura") Is DBNull.Value OrElse String.IsNullOrEmpty(CStr(NewRowX.Item("Estructura"))) Then NewRowX.Item("Estructura") = String.Empty

                                            ' The row is sent to the UI before the duplicate and
                                            ' validity checks. Each file handled here adds one UI
                                            ' row, which is why the ShowAll update can address it
                                            ' by FileNumber - 1.
                                            Callback.FireEvent(New BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "AgregarRenglonTablaInicial", .Obj = NewRowX})

                                            ' The progress total excludes files without a UUID.
                                            Callback.FireEvent(New BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "ConsultarNombreMaestro", .MssgGral = String.Format("Importando documento {0} de {1}", FileNumber, Files.Count - ErrorCount), .MssgDet = CStr(sRow.Item("UUID"))})

                                            ' The same member value is passed to every
                                            ' BuildDataBooksG call for every file in the run.
                                            Dim cms = ComplementoComercioExteriorInfoFile
                                            ' The path is kept in rutaArchivo for IsValid, the
                                            ' version loaders, the payment reader and the nomina
                                            ' readers below.
                                            rutaArchivo = CStr(sRow.Item("Archivo"))

                                            ' The existing-UUID result is filtered by this file's
                                            ' UUID. Any matching row marks the file as already
                                            ' stored, with status 2.
                                            If dtResultadoLista.Select(String.Format("UUID='{0}'", NewRowX.Item("UUID"))).Count > 0 Then
                                                ' This message is overwritten in Catch by the
                                                ' exception text, and Finally builds the detail from
                                                ' that.
                                                NewRowX.Item("Mensaje") = String.Format("El UUID: {0},  ya fué importado en la operación: {1}", NewRowX.Item("Operacion"), NewRowX.Item("Folio"))
                                                ' The status is set before the throw. Finally and
                                                ' the UI update therefore report it even though the
                                                ' message is replaced.
                                                NewRowX.Item("Estatus") = 2
                                                ' NumError is raised here and again in Finally for
                                                ' the same file. The outer Finally recomputes it
                                                ' when the detail list is not empty.
                                                BitacoraInfo.NumError += 1
                                                ' Finally looks for this exact text to also add the
                                                ' file name to XMLImportados. Changing the wording
                                                ' here breaks that check.
                                                Throw New Exception("El comprobante ya se encuentra importado, verifique la bitácora.")
                                            End If

                                            ' When IsValid returns False, nothing below runs and
                                            ' an exception is raised, so Finally records the file
                                            ' as failed.
                                            Dim FileValid = IsValid(rutaArchivo)

                                            ' Only a valid file reaches parsing, book building,
                                            ' Referencias and XMLImportados. An invalid one goes
                                            ' to the Else branch.
                                            If FileValid Then
                                                ' Both objects exist before the branch so the If
                                                ' expressions below can name either one. Only the
                                                ' one that matches the version is loaded from the
                                                ' file.
                                                Dim ComprInf As New cfdv3_3.Comprobante()
                                                Dim ComprInfX As New cfdv3_2.Comprobante()

                                                ' The XML text must be in MaestraInf before the
                                                ' first CreategComprobanteObject call, which
                                                ' receives MaestraInf. MaestraInf is then replaced
                                                ' by CreategMaestraObject in both branches.
                                                MaestraInf.XML = ReadTextFile(rutaArchivo, Nothing)

                                                ' The empty object is replaced at once by the first
                                                ' CreategComprobanteObject call, which builds it
                                                ' from MaestraInf.
                                                Dim FactInf As New CLS_gComprobanteInfo

                                                'Obtenemos cada uno de los nodos que contiene el archivo a guardar en guardata.
                                                FactInf = CreategComprobanteObject(Nothing, MaestraInf, 0)
                                                ' Any version other than "3.3" is parsed as 3.2.
                                                Dim Version As String = CStr(NewRowX.Item("Version"))
                                                If Version = "3.3" Then
                                                    ' 3.3 path: load the file, build the master from the
                                                    ' grid row, fill the comprobante from the 3.3
                                                    ' object, then set the discount.
                                                    ComprInf = cfdv3_3.Comprobante.LoadFromFile(rutaArchivo)
                                                    MaestraInf = CreategMaestraObject(NewRowX)
                                                    FactInf = CreategComprobanteObject3_3(FactInf, ComprInf, rutaArchivo)
                                                    ' Descuento is overwritten with the
                                                    ' ConvertirDolarPesos result for the loaded
                                                    ' comprobante, converted to Double.
                                                    MaestraInf.Descuento = Convert.ToDouble(ConvertirDolarPesos(ComprInf))
                                                    UUID = MaestraInf.uuid
                                                Else
                                                    ' 3.2 path: SetImpuestoISH runs on the new master
                                                    ' object before the comprobante object is filled.
                                                    ' The 3.3 path has no matching step.
                                                    ComprInfX = cfdv3_2.Comprobante.LoadFromFile(rutaArchivo)
                                                    MaestraInf = CreategMaestraObject(NewRowX)
                                                    SetImpuestoISH(MaestraInf, ComprInfX)
                                                    FactInf = CreategComprobanteObject(FactInf, ComprInfX, rutaArchivo)
                                                    UUID = MaestraInf.uuid
                                                    MaestraInf.Descuento = Convert.ToDouble(ConvertirDolarPesos(ComprInfX))
                                                End If
                                                ' GetXmlFileInfo can leave an error text in Mensaje.
                                                ' Raising it here turns the file into a failure
                                                ' after the object has been built but before any
                                                ' book rows are added.
                                                If Not String.IsNullOrEmpty(NewRowX.Item("Mensaje").ToString) Then Throw New Exception(NewRowX.Item("Mensaje").ToString)

                                                'Obtenemos los impuestos de la factura a guardar
                                                Dim TrasladosList As List(Of CLS_gTrasladosInfo) = If(Version = "3.3", MaestraDAL.GetImpuestosTrasladados33G(ComprInf), MaestraDAL.GetImpuestosTrasladados32G(ComprInfX))
                                                ' Taxes come from whichever comprobante object was
                                                ' loaded. The other one is still the empty instance
                                                ' from above.
                                                Dim RetencionesList As List(Of CLS_gRetencionesInfo) = If(Version = "3.3", MaestraDAL.GetImpuestosRetenidos33G(ComprInf), MaestraDAL.GetImpuestosRetenidos32G(ComprInfX))

                                                'Obtenemos los pagos ligados al comprobante a guardar
                                                Dim PagoList As List(Of CLS_Pago) = If(Version = "3.3", MaestraDAL.GetPagosG(rutaArchivo), Nothing)

                                                ' A document other than 3.3 is always built as a single set of
                                                ' book rows. A non-empty return from BuildDataBooksG
                                                ' is treated as an error.
                                                If Version <> "3.3" Then
                                                    ' BuildDataBooksG appends this document's rows to
                                                    ' TransInfo's books and advances its counters. The
                                                    ' nomina code below depends on those counters
                                                    ' pointing one past the rows just added.
                                                    Dim Anticipos As String = TransInfo.BuildDataBooksG(MaestraInf, FactInf, TrasladosList, RetencionesList, PagoList, cms, String.Empty, Nothing, Nothing)
                                                    If Not String.IsNullOrEmpty(Anticipos) Then
                                                        Throw New Exception(Anticipos)
                                                    End If
                                                End If
                                                ' A 3.3 payment document is split into one
                                                ' BuildDataBooksG call per payment. The first
                                                ' payment keeps the base UUID and later ones get
                                                ' "uuid|n". For example, three payments in ABC are
                                                ' stored as ABC, ABC|1 and ABC|2.
                                                If Version = "3.3" Then
                                                    ' PagoList is only built for 3.3, so this Count is
                                                    ' never reached with the Nothing that 3.2 produces.
                                                    If PagoList.Count = 0 Then
                                                        ' A 3.3 document without payments is built once,
                                                        ' like a 3.2 one, with the empty payment list.
                                                        Dim Anticipos As String = TransInfo.BuildDataBooksG(MaestraInf, FactInf, TrasladosList, RetencionesList, PagoList, cms, String.Empty, Nothing, Nothing)
                                                        If Not String.IsNullOrEmpty(Anticipos) Then
                                                            Throw New Exception(Anticipos)
                                                        End If
                                                    Else
                                                        ' The base UUID is kept apart because
                                                        ' MaestraInf.uuid and FactInf.UUID are overwritten
                                                        ' inside the loop. After the loop they still hold
                                                        ' the last suffix, and the nomina code below reads
                                                        ' MaestraInf.uuid.
                                                        Dim uuidBase As String = MaestraInf.uuid
                                                        ' Each pass gives BuildDataBooksG a one-item list,
                                                        ' so every payment becomes its own set of book rows.
                                                        For i_C As Integer = 0 To PagoList.Count - 1 Step 1
                                                            Dim list As List(Of CLS_Pago) = New List(Of CLS_Pago)
                                                            list.Add(PagoList(i_C))
                                                            If i_C > 0 Then
                                                                ' The suffix is set on both objects so the master
                                                                ' and comprobante rows of this payment carry the
                                                                ' same key. Pass 0 keeps the base UUID.
                                                                MaestraInf.uuid = String.Format("{0}|{1}", uuidBase, i_C.ToString())
                                                                FactInf.UUID = String.Format("{0}|{1}", uuidBase, i_C.ToString())
                                                            End If
                                                            ' An error text from any payment throws, marks the
                                                            ' whole file as failed and skips the remaining
                                                            ' payments. Rows added for earlier payments stay in
                                                            ' the chunk's books.
                                                            Dim Anticipos_List As String = TransInfo.BuildDataBooksG(MaestraInf, FactInf, TrasladosList, RetencionesList, list, cms, String.Empty, Nothing, Nothing)
                                                            If Not String.IsNullOrEmpty(Anticipos_List) Then
                                                                Throw New Exception(Anticipos_List)
                                                            End If
                                                        Next
                                                    End If
                                                End If

                                                'Datos de la Nomina.

                                                Dim ReciboBal As New CLS_ReciboBAL
                                                ' CfdTimbre is what the receipt builders receive. It
                                                ' is replaced by the loaded 3.2 object or filled
                                                ' from the 3.3 one below.
                                                Dim CfdTimbre As New cfdv3_2.Comprobante
                                                Dim nomina As New NominaEntity

                                                ' Receipt data is built only for documents whose
                                                ' Origen equals the nomina origin constant.
                                                If MaestraInf.Origen = CFDLib.Constantes.cfd.TIPOORIGEN Then
                                                    ' The receipt builders take a cfdv3_2 comprobante,
                                                    ' so a 3.3 document is copied field by field into
                                                    ' one. Only the fields mapped here are visible to
                                                    ' ReciboBal. The receiver address gets empty strings
                                                    ' because 3.3 carries no address.
                                                    If Version = "3.3" Then

                                                        ' The raw complement nodes are carried over
                                                        ' unchanged, so the receipt builders can read the
                                                        ' payroll complement of a 3.3 document.
                                                        CfdTimbre.Complemento = New cfdv3_2.ComprobanteComplemento
                                                        CfdTimbre.Complemento.Any = ComprInf.Complemento.Any

                                                        ' The issuer and receiver keep only RFC and name.
                                                        ' Other 3.3 fields are not mapped.
                                                        CfdTimbre.Emisor = New cfdv3_2.ComprobanteEmisor
                                                        CfdTimbre.Emisor.rfc = ComprInf.Emisor.Rfc
                                                        CfdTimbre.Emisor.nombre = ComprInf.Emisor.Nombre

                                                        CfdTimbre.Receptor = New cfdv3_2.ComprobanteReceptor
                                                        CfdTimbre.Receptor.rfc = ComprInf.Receptor.Rfc
                                                        CfdTimbre.Receptor.nombre = ComprInf.Receptor.Nombre

                                                        ' The 3.2 receiver type has an address node. Empty
                                                        ' strings are set in every field rather than leaving
                                                        ' the node empty.
                                                        CfdTimbre.Receptor.Domicilio = New cfdv3_2.t_Ubicacion
                                                        CfdTimbre.Receptor.Domicilio.calle = String.Empty
                                                        CfdTimbre.Receptor.Domicilio.noExterior = String.Empty
                                                        CfdTimbre.Receptor.Domicilio.noInterior = String.Empty
                                                        CfdTimbre.Receptor.Domicilio.referencia = String.Empty
                                                        CfdTimbre.Receptor.Domicilio.colonia = String.Empty
                                                        CfdTimbre.Receptor.Domicilio.localidad = String.Empty
                                                        CfdTimbre.Receptor.Domicilio.municipio = String.Empty
                                                        CfdTimbre.Receptor.Domicilio.estado = String.Empty
                                                        CfdTimbre.Receptor.Domicilio.pais = String.Empty
                                                        CfdTimbre.Receptor.Domicilio.codigoPostal = String.Empty


                                                        ' Series, folio, currency, payment terms and totals
                                                        ' are copied one to one. The exchange rate becomes
                                                        ' text because the 3.2 field is a string.
                                                        CfdTimbre.serie = ComprInf.Serie
                                                        CfdTimbre.folio = ComprInf.Folio

                                                        CfdTimbre.Moneda = ComprInf.Moneda
                                                        CfdTimbre.TipoCambio = ComprInf.TipoCambio.ToString()
                                                        CfdTimbre.metodoDePago = ComprInf.MetodoPago
                                                        CfdTimbre.condicionesDePago = ComprInf.CondicionesDePago
                                                        CfdTimbre.formaDePago = ComprInf.FormaPago

                                                        CfdTimbre.subTotal = ComprInf.SubTotal
                                                        CfdTimbre.total = ComprInf.Total
                                                        ' A new concept list is created before the loop, so
                                                        ' the first concept is at index 0 for the line after
                                                        ' it.
                                                        CfdTimbre.Conceptos = New List(Of cfdv3_2.ComprobanteConcepto)


                                                        ' Each 3.3 concept becomes a 3.2 concept. The 3.2
                                                        ' unit field takes ClaveUnidad, and other concept
                                                        ' fields are left empty.
                                                        For Each cc As cfdv3_3.ComprobanteConcepto In ComprInf.Conceptos
                                                            Dim cp As New cfdv3_2.ComprobanteConcepto
                                                            cp.cantidad = cc.Cantidad
                                                            cp.descripcion = cc.Descripcion
                                                            cp.importe = cc.Importe
                                                            cp.noIdentificacion = cc.NoIdentificacion
                                                            cp.unidad = cc.ClaveUnidad
                                                            cp.valorUnitario = cc.ValorUnitario
                                                            CfdTimbre.Conceptos.Add(cp)
                                                        Next
                                                        ' This indexes the first concept, so a 3.3 document
                                                        ' reaching this point needs at least one concept.
                                                        CfdTimbre.Conceptos(0).descripcion = ComprInf.Conceptos(0).Descripcion
                                                    Else
                                                        ' A 3.2 document is used as it is. In that case the
                                                        ' description of its first concept is what the
                                                        ' master row later receives.
                                                        CfdTimbre = ComprInfX
                                                    End If
                                                    ' ReadXml infers one table per element name. The
                                                    ' TimbreFiscalDigital element therefore becomes a
                                                    ' table whose first row is tested below.
                                                    Dim xmlSdsTimbres As DataSet = New DataSet()
                                                    xmlSdsTimbres.ReadXml(rutaArchivo)
                                                    ' The list starts empty. When the timbre table or
                                                    ' its Version column is missing, it stays empty and
                                                    ' no nomina rows or clones are made.
                                                    Dim NominaDataSets As List(Of CoreFoundation.eBook.BusinessLayer.CLS_BookDataset) = New List(Of CoreFoundation.eBook.BusinessLayer.CLS_BookDataset)

                                                    ' Reading the file as a DataSet finds the
                                                    ' TimbreFiscalDigital node. A Version of "Nomina12"
                                                    ' takes the list builder, which can return several
                                                    ' book datasets. Any other value yields exactly one
                                                    ' dataset. Without that table, its rows or a Version
                                                    ' column, no nomina rows are built.
                                                    If xmlSdsTimbres IsNot Nothing AndAlso xmlSdsTimbres.Tables.Contains("TimbreFiscalDigital") AndAlso xmlSdsTimbres.Tables("TimbreFiscalDigital").Rows.Count > 0 AndAlso xmlSdsTimbres.Tables("TimbreFiscalDigital").Columns.Contains("Version") Then
                                                        If xmlSdsTimbres.Tables("TimbreFiscalDigital").Rows(0)("Version").ToString() = "Nomina12" Then
                                                            ' This builder receives the base UUID and may return
                                                            ' several datasets. Each one after the first becomes
                                                            ' a separate document through the clone step below.
                                                            NominaDataSets = ReciboBal.GetNomina12BookDataSet_List(rutaArchivo, CfdTimbre, MaestraInf.uuid)
                                                        Else
                                                            ' This builder returns one dataset, so the loop
                                                            ' below runs once and clones nothing.
                                                            Dim bk As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset = ReciboBal.GetNominaBookDataSet(rutaArchivo, CfdTimbre, MaestraInf.uuid)
                                                            NominaDataSets.Add(bk)
                                                        End If
                                                    End If

                                                    ' iter counts the nomina datasets of one file. Only
                                                    ' iter 0 reuses the rows already built; the others
                                                    ' clone them below.
                                                    If NominaDataSets.Count > 0 Then
                                                        ' The counter is kept apart from the For Each so it
                                                        ' can select the first-dataset path and build the
                                                        ' "uuid|iter" suffixes.
                                                        Dim iter As Integer = 0
                                                        ' Each dataset's HeaderTable must have at least one
                                                        ' row, because row 0 is read for the payment number,
                                                        ' date and method.
                                                        For Each BooksRelation As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset In NominaDataSets
                                                            ' NominaNumPago comes from the first header row. For
                                                            ' every dataset after the first, the base UUID with
                                                            ' any pipe removed is replaced by "uuid|iter". For
                                                            ' example, uuid "ABC" at iter 2 turns "ABC" inside
                                                            ' the value into "ABC|2". The first dataset keeps
                                                            ' the value unchanged.
                                                            Dim NominaNumPago As String = If(Not String.IsNullOrEmpty(BooksRelation.HeaderTable.Rows(0)("NumConceptoComplemento").ToString), BooksRelation.HeaderTable.Rows(0)("NumConceptoComplemento").ToString, String.Empty)
                                                            If iter > 0 Then
                                                                NominaNumPago = NominaNumPago.Replace(MaestraInf.uuid.Replace("|", String.Empty), String.Format("{0}|{1}", MaestraInf.uuid.Replace("|", String.Empty), iter.ToString()))
                                                            End If
                                                            ' An empty FechaPago stays empty. Otherwise it is
                                                            ' parsed and reformatted, so the master row always
                                                            ' receives either empty text or dd/MM/yyyy.
                                                            Dim NominaFechaPago As String
                                                            If String.IsNullOrEmpty(BooksRelation.HeaderTable.Rows(0)("FechaPago").ToString) Then
                                                                NominaFechaPago = String.Empty
                                                            Else
                                                                ' Convert.ToDateTime parses with the current
                                                                ' culture. The result is stored as a dd/MM/yyyy
                                                                ' string, like the other nomina dates.
                                                                Dim DateNomina As DateTime = Convert.ToDateTime(BooksRelation.HeaderTable.Rows(0)("FechaPago"))
                                                                NominaFechaPago = DateNomina.ToString("dd/MM/yyyy")
                                                            End If
                                                            ' The payment method is taken as text from the first
                                                            ' header row. An empty value becomes String.Empty.
                                                            Dim NominaMetodoPago As String = If(Not String.IsNullOrEmpty(BooksRelation.HeaderTable.Rows(0)("MetodoPago").ToString), BooksRelation.HeaderTable.Rows(0)("MetodoPago").ToString, String.Empty)

                                                            ' One NOMINA row is added per header row, and
                                                            ' IdRecibo advances once per row.
                                                            For Each oro As DataRow In BooksRelation.HeaderTable.Rows
                                                                ' The row is created from TableNomina and added to
                                                                ' that table directly. TableNomina is the table
                                                                ' registered as the "NOMINA" book of each chunk.
                                                                Dim nro As DataRow = TableNomina.NewRow
                                                                ' IdRecibo starts at 0 for each chunk, so receipt
                                                                ' rows are numbered from 0 within it.
                                                                nro("IdRecibo") = TransInfo.IdRecibo
                                                                nro("IdDetalleComprobante") = 0
                                                                ' The creation date is stored as dd/MM/yyyy text,
                                                                ' the same format used for the payment and
                                                                ' end-of-validity dates.
                                                                nro("FechaCreacion") = DateTime.Now.ToString("dd/MM/yyyy")
                                                                nro("CreadoPor") = [GLOBAL].gUsuario.Iniciales
                                                                nro("Estatus") = 0
                                                                nro("TipoRelacion") = 0
                                                                ' Operacion is set to 1 here and later overwritten
                                                                ' with the source value, or with DBNull when the
                                                                ' header table has no Operacion column.
                                                                nro("Operacion") = 1
                                                                ' Every header row of one dataset gets the same
                                                                ' payment number, taken from that dataset's first
                                                                ' row and suffixed for datasets after the first.
                                                                nro("NumConceptoComplemento") = NominaNumPago
                                                                nro("NumConceptoPagoEspecificado") = 0
                                                                ' The first nomina dataset points at the comprobante
                                                                ' row that BuildDataBooksG already added, which is
                                                                ' the counter minus one. Later datasets use the
                                                                ' current counter value, because the comprobante row
                                                                ' cloned below takes that id and the counter only
                                                                ' advances after the clone.
                                                                nro("IdComprobante") = TransInfo.IdComprobante - If(iter = 0, 1, 0)

                                                                ' Source columns missing from the header table
                                                                ' become DBNull. Every target column must exist in
                                                                ' the NOMINA schema, or the assignment throws.
                                                                nro("Descripcion") = If(oro.Table.Columns.Contains("Descripcion"), oro.Item("Descripcion"), DBNull.Value)
                                                                ' Each line copies one header column when it exists.
                                                                ' Extra source columns are ignored, and missing ones
                                                                ' become DBNull.
                                                                nro("TipoComprobante") = If(oro.Table.Columns.Contains("TipoComprobante"), oro.Item("TipoComprobante"), DBNull.Value)
                                                                nro("SerieRecibo") = If(oro.Table.Columns.Contains("SerieRecibo"), oro.Item("SerieRecibo"), DBNull.Value)
                                                                nro("FolioRecibo") = If(oro.Table.Columns.Contains("FolioRecibo"), oro.Item("FolioRecibo"), DBNull.Value)
                                                                nro("NumAprobacion") = If(oro.Table.Columns.Contains("NumAprobacion"), oro.Item("NumAprobacion"), DBNull.Value)
                                                                nro("ClientePaga") = If(oro.Table.Columns.Contains("ClientePaga"), oro.Item("ClientePaga"), DBNull.Value)
                                                                nro("RFCEmpresa") = If(oro.Table.Columns.Contains("RFCEmpresa"), oro.Item("RFCEmpresa"), DBNull.Value)
                                                                nro("Version") = If(oro.Table.Columns.Contains("Version"), oro.Item("Version"), DBNull.Value)
                                                                nro("Numdiasbasepago") = If(oro.Table.Columns.Contains("Numdiasbasepago"), oro.Item("Numdiasbasepago"), DBNull.Value)
                                                                nro("Anoaplicadepreliq") = If(oro.Table.Columns.Contains("Anoaplicadepreliq"), oro.Item("Anoaplicadepreliq"), DBNull.Value)
                                                                nro("Mesaplicadepreliq") = If(oro.Table.Columns.Contains("Mesaplicadepreliq"), oro.Item("Mesaplicadepreliq"), DBNull.Value)
                                                                nro("IdTrabajador") = If(oro.Table.Columns.Contains("IdTrabajador"), oro.Item("IdTrabajador"), DBNull.Value)
                                                                nro("IDDIMSS") = If(oro.Table.Columns.Contains("IDDIMSS"), oro.Item("IDDIMSS"), DBNull.Value)
                                                                nro("Numerotrabajador") = If(oro.Table.Columns.Contains("Numerotrabajador"), oro.Item("Numerotrabajador"), DBNull.Value)
                                                                nro("Numdiastrabajados") = If(oro.Table.Columns.Contains("Numdiastrabajados"), oro.Item("Numdiastrabajados"), DBNull.Value)
                                                                nro("IDJefedeDepartamento") = If(oro.Table.Columns.Contains("IDJefedeDepartamento"), oro.Item("IDJefedeDepartamento"), DBNull.Value)
                                                                nro("Folio") = If(oro.Table.Columns.Contains("Folio"), oro.Item("Folio"), DBNull.Value)
                                                                nro("Faltasinjustificadas") = If(oro.Table.Columns.Contains("Faltasinjustificadas"), oro.Item("Faltasinjustificadas"), DBNull.Value)
                                                                nro("Sueldodiario") = If(oro.Table.Columns.Contains("Sueldodiario"), oro.Item("Sueldodiario"), DBNull.Value)
                                                                nro("Sueldointegrado") = If(oro.Table.Columns.Contains("Sueldointegrado"), oro.Item("Sueldointegrado"), DBNull.Value)
                                                                nro("Totaldepercepciones") = If(oro.Table.Columns.Contains("Totaldepercepciones"), oro.Item("Totaldepercepciones"), DBNull.Value)
                                                                nro("Totaldededucciones") = If(oro.Table.Columns.Contains("Totaldededucciones"), oro.Item("Totaldededucciones"), DBNull.Value)
                                                                nro("Subsidioparaelempleo") = If(oro.Table.Columns.Contains("Subsidioparaelempleo"), oro.Item("Subsidioparaelempleo"), DBNull.Value)
                                                                nro("Isrretenido") = If(oro.Table.Columns.Contains("Isrretenido"), oro.Item("Isrretenido"), DBNull.Value)
                                                                nro("Operacion") = If(oro.Table.Columns.Contains("Operacion"), oro.Item("Operacion"), DBNull.Value)
                                                                nro("Totaldecompensaciones") = If(oro.Table.Columns.Contains("Totaldecompensaciones"), oro.Item("Totaldecompensaciones"), DBNull.Value)
                                                                nro("Totalimpuestoretenido") = If(oro.Table.Columns.Contains("Totalimpuestoretenido"), oro.Item("Totalimpuestoretenido"), DBNull.Value)
                                                                nro("Totalgravado") = If(oro.Table.Columns.Contains("Totalgravado"), oro.Item("Totalgravado"), DBNull.Value)
                                                                nro("Totalexento") = If(oro.Table.Columns.Contains("Totalexento"), oro.Item("Totalexento"), DBNull.Value)
                                                                nro("Totalotraspercepciones") = If(oro.Table.Columns.Contains("Totalotraspercepciones"), oro.Item("Totalotraspercepciones"), DBNull.Value)
                                                                nro("Sueldo") = If(oro.Table.Columns.Contains("Sueldo"), oro.Item("Sueldo"), DBNull.Value)
                                                                nro("Importeordinario") = If(oro.Table.Columns.Contains("Importeordinario"), oro.Item("Importeordinario"), DBNull.Value)
                                                                nro("MetodoPago") = If(oro.Table.Columns.Contains("MetodoPago"), oro.Item("MetodoPago"), DBNull.Value)
                                                                nro("Nominalasdeduc") = If(oro.Table.Columns.Contains("Nominalasdeduc"), oro.Item("Nominalasdeduc"), DBNull.Value)
                                                                nro("Importededuccion") = If(oro.Table.Columns.Contains("Importededuccion"), oro.Item("Importededuccion"), DBNull.Value)
                                                                nro("TotalPercepciones") = If(oro.Table.Columns.Contains("TotalPercepciones"), oro.Item("TotalPercepciones"), DBNull.Value)
                                                                nro("Iddetraspercepcion") = If(oro.Table.Columns.Contains("Iddetraspercepcion"), oro.Item("Iddetraspercepcion"), DBNull.Value)
                                                                nro("Nominaasper") = If(oro.Table.Columns.Contains("Nominaasper"), oro.Item("Nominaasper"), DBNull.Value)
                                                                nro("Clave") = If(oro.Table.Columns.Contains("Clave"), oro.Item("Clave"), DBNull.Value)
                                                                nro("Tipohoras") = If(oro.Table.Columns.Contains("Tipohoras"), oro.Item("Tipohoras"), DBNull.Value)
                                                                nro("Dias") = If(oro.Table.Columns.Contains("Dias"), oro.Item("Dias"), DBNull.Value)
                                                                nro("Horas") = If(oro.Table.Columns.Contains("Horas"), oro.Item("Horas"), DBNull.Value)
                                                                nro("Importetotal") = If(oro.Table.Columns.Contains("Importetotal"), oro.Item("Importetotal"), DBNull.Value)
                                                                nro("importepagado") = If(oro.Table.Columns.Contains("importepagado"), oro.Item("importepagado"), DBNull.Value)
                                                                nro("Fechainicialpago") = If(oro.Table.Columns.Contains("Fechainicialpago"), oro.Item("Fechainicialpago"), DBNull.Value)
                                                                nro("Fechafinalpago") = If(oro.Table.Columns.Contains("Fechafinalpago"), oro.Item("Fechafinalpago"), DBNull.Value)
                                                                nro("Numerodiaspagados") = If(oro.Table.Columns.Contains("Numerodiaspagados"), oro.Item("Numerodiaspagados"), DBNull.Value)
                                                                nro("Noordinario") = If(oro.Table.Columns.Contains("Noordinario"), oro.Item("Noordinario"), DBNull.Value)
                                                                nro("TipoContrato") = If(oro.Table.Columns.Contains("TipoContrato"), oro.Item("TipoContrato"), DBNull.Value)
                                                                nro("TipoReg") = If(oro.Table.Columns.Contains("TipoReg"), oro.Item("TipoReg"), DBNull.Value)
                                                                nro("FechaInicioRelLab") = If(oro.Table.Columns.Contains("FechaInicioRelLab"), oro.Item("FechaInicioRelLab"), DBNull.Value)
                                                                nro("AntigoedadNomina") = If(oro.Table.Columns.Contains("AntigoedadNomina"), oro.Item("AntigoedadNomina"), DBNull.Value)
                                                                nro("TipoRegimenNomina") = If(oro.Table.Columns.Contains("TipoRegimenNomina"), oro.Item("TipoRegimenNomina"), DBNull.Value)
                                                                nro("PeriodicidadPagoNomina") = If(oro.Table.Columns.Contains("PeriodicidadPagoNomina"), oro.Item("PeriodicidadPagoNomina"), DBNull.Value)
                                                                nro("ClaveEntFed") = If(oro.Table.Columns.Contains("ClaveEntFed"), oro.Item("ClaveEntFed"), DBNull.Value)
                                                                nro("EsquemaNomina") = If(oro.Table.Columns.Contains("EsquemaNomina"), oro.Item("EsquemaNomina"), DBNull.Value)
                                                                ' FechaPago is copied here in its original form.
                                                                ' Only the master row receives the dd/MM/yyyy
                                                                ' version built above.
                                                                nro("FechaPago") = If(oro.Table.Columns.Contains("FechaPago"), oro.Item("FechaPago"), DBNull.Value)
                                                                nro("FechaFinVigencia") = If(oro.Table.Columns.Contains("FechaFinVigencia"), oro.Item("FechaFinVigencia"), DBNull.Value)
                                                                ' The end-of-validity date is reformatted only when
                                                                ' a value was copied.
                                                                If Not String.IsNullOrEmpty(nro("FechaFinVigencia").ToString) Then
                                                                    ' The copied text in nro was only checked for
                                                                    ' emptiness. The date itself is parsed again from
                                                                    ' the source row with the current culture.
                                                                    nro("FechaFinVigencia") = Convert.ToDateTime(oro("FechaFinVigencia")).ToString("dd/MM/yyyy")
                                                                End If
                                                                ' File type, RFC, CURP, invoice number and salary
                                                                ' bases follow, copied in the same way.
                                                                nro("TipoArchivoNomina") = If(oro.Table.Columns.Contains("TipoArchivoNomina"), oro.Item("TipoArchivoNomina"), DBNull.Value)
                                                                nro("RFCNomina") = If(oro.Table.Columns.Contains("RFCNomina"), oro.Item("RFCNomina"), DBNull.Value)
                                                                nro("CURPNomina") = If(oro.Table.Columns.Contains("CURPNomina"), oro.Item("CURPNomina"), DBNull.Value)
                                                                nro("NumeroFacturaNomina") = If(oro.Table.Columns.Contains("NumeroFacturaNomina"), oro.Item("NumeroFacturaNomina"), DBNull.Value)
                                                                nro("SalarioBaseCotApor") = If(oro.Table.Columns.Contains("SalarioBaseCotApor"), oro.Item("SalarioBaseCotApor"), DBNull.Value)
                                                                nro("SalarioDiarioIntegradoNomina") = If(oro.Table.Columns.Contains("SalarioDiarioIntegradoNomina"), oro.Item("SalarioDiarioIntegradoNomina"), DBNull.Value)
                                                                nro("NumDiasVacaciones") = If(oro.Table.Columns.Contains("NumDiasVacaciones"), oro.Item("NumDiasVacaciones"), DBNull.Value)
                                                                nro("UnidadMedidaTiempoNomina") = If(oro.Table.Columns.Contains("UnidadMedidaTiempoNomina"), oro.Item("UnidadMedidaTiempoNomina"), DBNull.Value)
                                                                nro("RiesgoPuesto") = If(oro.Table.Columns.Contains("RiesgoPuesto"), oro.Item("RiesgoPuesto"), DBNull.Value)
                                                                nro("CuentaBancariaNomina") = If(oro.Table.Columns.Contains("CuentaBancariaNomina"), oro.Item("CuentaBancariaNomina"), DBNull.Value)
                                                                nro("BancoNomina") = If(oro.Table.Columns.Contains("BancoNomina"), oro.Item("BancoNomina"), DBNull.Value)
                                                                ' The legal, supplier and receiver columns follow
                                                                ' the same copy rule. A receipt without them keeps
                                                                ' DBNull in every one of these fields.
                                                                nro("legalOrigenRecurso") = If(oro.Table.Columns.Contains("legalOrigenRecurso"), oro.Item("legalOrigenRecurso"), DBNull.Value)
                                                                nro("legalMontoRecursoPropio") = If(oro.Table.Columns.Contains("legalMontoRecursoPropio"), oro.Item("legalMontoRecursoPropio"), DBNull.Value)
                                                                nro("proveedorNombre") = If(oro.Table.Columns.Contains("proveedorNombre"), oro.Item("proveedorNombre"), DBNull.Value)
                                                                nro("proveedorRFC") = If(oro.Table.Columns.Contains("proveedorRFC"), oro.Item("proveedorRFC"), DBNull.Value)
                                                                nro("proveedorCalle") = If(oro.Table.Columns.Contains("proveedorCalle"), oro.Item("proveedorCalle"), DBNull.Value)
                                                                nro("proveedorNoEx") = If(oro.Table.Columns.Contains("proveedorNoEx"), oro.Item("proveedorNoEx"), DBNull.Value)
                                                                nro("proveedorNoIn") = If(oro.Table.Columns.Contains("proveedorNoIn"), oro.Item("proveedorNoIn"), DBNull.Value)
                                                                nro("proveedorCol") = If(oro.Table.Columns.Contains("proveedorCol"), oro.Item("proveedorCol"), DBNull.Value)
                                                                nro("proveedorLoc") = If(oro.Table.Columns.Contains("proveedorLoc"), oro.Item("proveedorLoc"), DBNull.Value)
                                                                nro("proveedorRef") = If(oro.Table.Columns.Contains("proveedorRef"), oro.Item("proveedorRef"), DBNull.Value)
                                                                nro("proveedorMun") = If(oro.Table.Columns.Contains("proveedorMun"), oro.Item("proveedorMun"), DBNull.Value)
                                                                nro("proveedorEdo") = If(oro.Table.Columns.Contains("proveedorEdo"), oro.Item("proveedorEdo"), DBNull.Value)
                                                                nro("proveedorPais") = If(oro.Table.Columns.Contains("proveedorPais"), oro.Item("proveedorPais"), DBNull.Value)
                                                                nro("proveedorCP") = If(oro.Table.Columns.Contains("proveedorCP"), oro.Item("proveedorCP"), DBNull.Value)
                                                                nro("receptorNombre") = If(oro.Table.Columns.Contains("receptorNombre"), oro.Item("receptorNombre"), DBNull.Value)
                                                                nro("receptorRFC") = If(oro.Table.Columns.Contains("receptorRFC"), oro.Item("receptorRFC"), DBNull.Value)
                                                                nro("receptorCalle") = If(oro.Table.Columns.Contains("receptorCalle"), oro.Item("receptorCalle"), DBNull.Value)
                                                                nro("receptorNoEx") = If(oro.Table.Columns.Contains("receptorNoEx"), oro.Item("receptorNoEx"), DBNull.Value)
                                                                nro("receptorNoIn") = If(oro.Table.Columns.Contains("receptorNoIn"), oro.Item("receptorNoIn"), DBNull.Value)
                                                                nro("receptorCol") = If(oro.Table.Columns.Contains("receptorCol"), oro.Item("receptorCol"), DBNull.Value)
                                                                nro("receptorLoc") = If(oro.Table.Columns.Contains("receptorLoc"), oro.Item("receptorLoc"), DBNull.Value)
                                                                nro("receptorRef") = If(oro.Table.Columns.Contains("receptorRef"), oro.Item("receptorRef"), DBNull.Value)
                                                                nro("receptorMun") = If(oro.Table.Columns.Contains("receptorMun"), oro.Item("receptorMun"), DBNull.Value)
                                                                nro("receptorEdo") = If(oro.Table.Columns.Contains("receptorEdo"), oro.Item("receptorEdo"), DBNull.Value)
                                                                nro("receptorPais") = If(oro.Table.Columns.Contains("receptorPais"), oro.Item("receptorPais"), DBNull.Value)
                                                                nro("receptorCP") = If(oro.Table.Columns.Contains("receptorCP"), oro.Item("receptorCP"), DBNull.Value)
                                                                ' Only the first concept's description, unit,
                                                                ' quantity, price and subtotal are copied.
                                                                nro("Concepto1") = If(oro.Table.Columns.Contains("Concepto1"), oro.Item("Concepto1"), DBNull.Value)
                                                                nro("Unidad1") = If(oro.Table.Columns.Contains("Unidad1"), oro.Item("Unidad1"), DBNull.Value)
                                                                nro("Cantidad1") = If(oro.Table.Columns.Contains("Cantidad1"), oro.Item("Cantidad1"), DBNull.Value)
                                                                nro("PrecioUnitario1") = If(oro.Table.Columns.Contains("PrecioUnitario1"), oro.Item("PrecioUnitario1"), DBNull.Value)
                                                                nro("SubTotal1") = If(oro.Table.Columns.Contains("SubTotal1"), oro.Item("SubTotal1"), DBNull.Value)
                                                                ' The row is added before IdRecibo advances, so the
                                                                ' stored IdRecibo equals the counter value at the
                                                                ' moment the row was created.
                                                                TableNomina.Rows.Add(nro)
                                                                ' With two header rows the counter goes from n to n
                                                                ' + 2, and the two rows store n and n + 1.
                                                                TransInfo.IdRecibo += 1
                                                            Next
                                                            ' Each nomina dataset after the first gets its own
                                                            ' master, comprobante and detail rows. They are
                                                            ' cloned from the most recent ones, so every receipt
                                                            ' in one file is stored as a separate document.
                                                            If iter > 0 Then
                                                                ' The master row at position IdMaestra - 1 is cloned
                                                                ' with AddGenericRowG and appended. The counter then
                                                                ' advances, so the clone becomes the row at the new
                                                                ' IdMaestra - 1.
                                                                TransInfo.BooksList.Find(Function(x As CLS_gMaestraDAL.GuardataBooks)
                                                                                             ' The book is found by comparing Nodo with the
                                                                                             ' master book name. The same lookup is repeated for
                                                                                             ' every access below.
                                                                                             Return x.Nodo = TransInfo.BookName
                                                                                         End Function).DataContent.Rows.Add(TransInfo.AddGenericRowG(TransInfo.BooksList.Find(Function(x As CLS_gMaestraDAL.GuardataBooks)
                                                                                                                                                                          Return x.Nodo = TransInfo.BookName
                                                                                                                                                                      End Function).DataContent, TransInfo.IdMaestra - 1))
                                                                ' After the increment, IdMaestra - 1 points at the
                                                                ' clone. The payment fields and suffixed UUID set
                                                                ' below therefore land on the new master row.
                                                                TransInfo.IdMaestra += 1

                                                                TransInfo.BooksList.Find(Function(y As CLS_gMaestraDAL.GuardataBooks)
                                                                                             ' The comprobante row at IdComprobante - 1 is cloned
                                                                                             ' the same way. Its counter advances only after the
                                                                                             ' detail rows are copied.
                                                                                             Return y.Nodo = rpeDAL.BookName
                                                                                         End Function).DataContent.Rows.Add(TransInfo.AddGenericRowG(TransInfo.BooksList.Find(Function(x As CLS_gMaestraDAL.GuardataBooks)
                                                                                                                                                                          Return x.Nodo = rpeDAL.BookName
                                                                                                                                                                      End Function).DataContent, TransInfo.IdComprobante - 1))

                                                                ' Select returns an array snapshot, so adding cloned
                                                                ' detail rows to the same table inside this loop
                                                                ' does not change what is iterated. Only details
                                                                ' with fk_id equal to the source comprobante are
                                                                ' copied.
                                                                For Each row_cliente_det As DataRow In TransInfo.BooksList.Find(Function(z As CLS_gMaestraDAL.GuardataBooks)
                                                                                                                                    ' The filter uses the id of the source comprobante.
                                                                                                                                    ' With the counter at 5, the source is 4, and the
                                                                                                                                    ' details with fk_id=4 are copied.
                                                                                                                                    Return z.Nodo = rpeDAL.BookDetailName
                                                                                                                                End Function).DataContent.Select(String.Format("fk_id={0}", TransInfo.IdComprobante - 1))
                                                                    ' Each copy starts as an empty row of the detail
                                                                    ' book and takes every column value of its source
                                                                    ' row, fk_id included, before fk_id is changed.
                                                                    Dim nw As DataRow = TransInfo.BooksList.Find(Function(y As CLS_gMaestraDAL.GuardataBooks)
                                                                                                                     Return y.Nodo = rpeDAL.BookDetailName
                                                                                                                 End Function).DataContent.NewRow()
                                                                    For Each column As DataColumn In TransInfo.BooksList.Find(Function(x As CLS_gMaestraDAL.GuardataBooks)
                                                                                                                                  Return x.Nodo = rpeDAL.BookDetailName
                                                                                                                              End Function).DataContent.Columns
                                                                        nw(column.ColumnName) = row_cliente_det(column.ColumnName)
                                                                    Next
                                                                    ' The copy is appended, so it is the last row. The
                                                                    ' following statements reach it through Rows.Count -
                                                                    ' 1.
                                                                    TransInfo.BooksList.Find(Function(y As CLS_gMaestraDAL.GuardataBooks)
                                                                                                 Return y.Nodo = rpeDAL.BookDetailName
                                                                                             End Function).DataContent.Rows.Add(nw)
                                                                    TransInfo.BooksList.Find(Function(x As CLS_gMaestraDAL.GuardataBooks)
                                                                                                 Return x.Nodo = rpeDAL.BookDetailName
                                                                                             End Function).DataContent.Rows(TransInfo.BooksList.Find(Function(y As CLS_gMaestraDAL.GuardataBooks)
                                                                                                                                                         Return y.Nodo = rpeDAL.BookDetailName
                                                                                                                                                     End Function).DataContent.Rows.Count - 1).BeginEdit()

                                                                    ' Each copied detail row is re-pointed through
                                                                    ' fk_id to the new comprobante id, which is the
                                                                    ' counter value before the increment below.
                                                                    TransInfo.BooksList.Find(Function(y As CLS_gMaestraDAL.GuardataBooks)
                                                                                                 ' With the counter at 5, each copy gets fk_id=5,
                                                                                                 ' which is the id the cloned comprobante takes once
                                                                                                 ' the counter advances.
                                                                                                 Return y.Nodo = rpeDAL.BookDetailName
                                                                                             End Function).DataContent.Rows(TransInfo.BooksList.Find(Function(z As CLS_gMaestraDAL.GuardataBooks)
                                                                                                                                                         Return z.Nodo = rpeDAL.BookDetailName
                                                                                                                                                     End Function).DataContent.Rows.Count - 1)("fk_id") = TransInfo.IdComprobante

                                                                    TransInfo.BooksList.Find(Function(y As CLS_gMaestraDAL.GuardataBooks)
                                                                                                 Return y.Nodo = rpeDAL.BookDetailName
                                                                                             End Function).DataContent.Rows(TransInfo.BooksList.Find(Function(z As CLS_gMaestraDAL.GuardataBooks)
                                                                                                                                                         Return z.Nodo = rpeDAL.BookDetailName
                                                                                                                                                     End Function).DataContent.Rows.Count - 1).EndEdit()
                                                                Next
                                                                ' After the increment, IdComprobante - 1 is the
                                                                ' cloned header row. The next nomina dataset
                                                                ' therefore links its receipts to this clone's id.
                                                                TransInfo.IdComprobante += 1

                                                                ' Rows are reached by position using the counter.
                                                                ' This relies on each book's rows being appended in
                                                                ' step with its counter, so that row n holds id n.
                                                                ' Adding rows to these books anywhere else breaks
                                                                ' the indexing.
                                                                TransInfo.BooksList.Find(Function(y As CLS_gMaestraDAL.GuardataBooks)
                                                                                             ' The edit touches the clone just appended, at
                                                                                             ' position IdComprobante - 1. This works because row
                                                                                             ' positions match ids within the chunk's book.
                                                                                             Return y.Nodo = rpeDAL.BookName
                                                                                         End Function).DataContent.Rows(TransInfo.IdComprobante - 1).BeginEdit()

                                                                ' The cloned comprobante row is linked to the cloned
                                                                ' master row and gets the suffixed UUID "uuid|iter".
                                                                ' This keeps its key apart from the first receipt's
                                                                ' row.
                                                                TransInfo.BooksList.Find(Function(y As CLS_gMaestraDAL.GuardataBooks)
                                                                                             ' The clone is linked to the master clone made just
                                                                                             ' above, which sits at IdMaestra - 1.
                                                                                             Return y.Nodo = rpeDAL.BookName
                                                                                         End Function).DataContent.Rows(TransInfo.IdComprobante - 1)("fk_maestra") = TransInfo.IdMaestra - 1

                                                                TransInfo.BooksList.Find(Function(y As CLS_gMaestraDAL.GuardataBooks)
                                                                                             ' The suffix uses MaestraInf.uuid as it stands. For
                                                                                             ' example, a base "ABC" and iter 1 store "ABC|1" in
                                                                                             ' the cloned comprobante row.
                                                                                             Return y.Nodo = rpeDAL.BookName
                                                                                         End Function).DataContent.Rows(TransInfo.IdComprobante - 1)("UUID") = String.Format("{0}|{1}", MaestraInf.uuid, iter.ToString())

                                                                TransInfo.BooksList.Find(Function(y As CLS_gMaestraDAL.GuardataBooks)
                                                                                             Return y.Nodo = rpeDAL.BookName
                                                                                         End Function).DataContent.Rows(TransInfo.IdComprobante - 1).EndEdit()
                                                            End If

                                                            ' Whichever master row is current gets the nomina
                                                            ' payment values: the original row for the first
                                                            ' dataset, the clone for later ones. The description
                                                            ' is taken from the first concept of CfdTimbre.
                                                            TransInfo.BooksList.Find(Function(x As CLS_gMaestraDAL.GuardataBooks)
                                                                                         ' For the first dataset this row was added by
                                                                                         ' BuildDataBooksG. For later datasets it is the
                                                                                         ' clone made just above.
                                                                                         Return x.Nodo = TransInfo.BookName
                                                                                     End Function).DataContent.Rows(TransInfo.IdMaestra - 1).BeginEdit()

                                                            ' The payment number written here is the same value
                                                            ' given to this dataset's NOMINA rows, so master and
                                                            ' receipts share it.
                                                            TransInfo.BooksList.Find(Function(x As CLS_gMaestraDAL.GuardataBooks)
                                                                                         Return x.Nodo = TransInfo.BookName
                                                                                     End Function).DataContent.Rows(TransInfo.IdMaestra - 1)("NumConceptoComplemento") = NominaNumPago

                                                            ' CfdTimbre must have at least one concept here. For
                                                            ' a 3.3 document that was ensured by the copy above;
                                                            ' a 3.2 document supplies its own list.
                                                            TransInfo.BooksList.Find(Function(x As CLS_gMaestraDAL.GuardataBooks)
                                                                                         Return x.Nodo = TransInfo.BookName
                                                                                     End Function).DataContent.Rows(TransInfo.IdMaestra - 1)("Descripcion") = CfdTimbre.Conceptos(0).descripcion

                                                            TransInfo.BooksList.Find(Function(x As CLS_gMaestraDAL.GuardataBooks)
                                                                                         Return x.Nodo = TransInfo.BookName
                                                                                     End Function).DataContent.Rows(TransInfo.IdMaestra - 1)("FechaPago") = NominaFechaPago

                                                            TransInfo.BooksList.Find(Function(x As CLS_gMaestraDAL.GuardataBooks)
                                                                                         Return x.Nodo = TransInfo.BookName
                                                                                     End Function).DataContent.Rows(TransInfo.IdMaestra - 1)("MetodoPago") = NominaMetodoPago

                                                            ' Only cloned master rows get the "uuid|iter"
                                                            ' suffix. The first receipt keeps the UUID set by
                                                            ' BuildDataBooksG.
                                                            If iter > 0 Then
                                                                ' The master clone gets the same "uuid|iter" value
                                                                ' as its comprobante clone, so the two rows carry
                                                                ' matching keys.
                                                                TransInfo.BooksList.Find(Function(x As CLS_gMaestraDAL.GuardataBooks)
                                                                                             Return x.Nodo = TransInfo.BookName
                                                                                         End Function).DataContent.Rows(TransInfo.IdMaestra - 1)("UUID") = String.Format("{0}|{1}", MaestraInf.uuid, iter.ToString())
                                                            End If

                                                            TransInfo.BooksList.Find(Function(x As CLS_gMaestraDAL.GuardataBooks)
                                                                                         Return x.Nodo = TransInfo.BookName
                                                                                     End Function).DataContent.Rows(TransInfo.IdMaestra - 1).EndEdit()
                                                            ' The counter advances only after every row for this
                                                            ' dataset has been written, so the next dataset
                                                            ' clones from the rows just finished.
                                                            iter += 1
                                                        Next
                                                    End If
                                                End If
                                                ' Referencias gets the UUID only after all book rows
                                                ' for the file were built without error, so a failed
                                                ' file does not enable the insert by itself.
                                                Referencias.Add(UUID)


                                                ' A fresh components object is created for each
                                                ' successful file, and this call runs before the
                                                ' file name is recorded.
                                                Dim abc As New CLS_AdditionalComponentsBAL


                                                ' Errors while filling the client, supplier,
                                                ' carrier, concept and product books are discarded,
                                                ' so they never mark the file as failed.
                                                Try
                                                    ' This overload receives the master origin and the
                                                    ' file path together with the book datasets
                                                    ' described above.
                                                    abc.FillAdditionalBooks(MaestraInf.Origen, rutaArchivo, TableClientes, TableProveedor, TableTransportistas, TableConcepto, TableProduc, TableTransp)

                                                Catch ex As Exception

                                                End Try


                                                ' XMLImportados is a member and grows across calls.
                                                ' Names after the first are prefixed with a comma
                                                ' and every name ends in CRLF, for example "a.xml"
                                                ' CRLF ",b.xml" CRLF.
                                                If String.IsNullOrEmpty(XMLImportados) Then
                                                    ' For example, after "a.xml" CRLF, the next name is
                                                    ' added as ",b.xml" CRLF.
                                                    XMLImportados &= String.Format("{0}" & vbCrLf, NewRowX.Item("FileName"))
                                                Else
                                                    XMLImportados &= String.Format(",{0}" & vbCrLf, NewRowX.Item("FileName"))
                                                End If

                                            Else
                                                ' The text of this exception becomes the file's
                                                ' message in Catch, and Finally then records the
                                                ' file as failed.
                                                Throw New Exception("El XML no es válido")
                                            End If

                                        Catch ex As Exception
                                            ' The message is cut to 100 characters, with fallback
                                            ' text when empty, and escaped for SQL. A non-empty
                                            ' message is what Finally treats as failure.
                                            message = LORVAVEX.PROCNASA.Funciones.sqlEscape(Funciones.StringLimit(ex.Message, 100, "No es posible guardar el XML"))
                                            ' A fresh schema row has only FileName set. Every
                                            ' other column, including Estatus, Estructura and
                                            ' RutaXML, stays DBNull for the Finally below.
                                            If NewRowX Is Nothing Then
                                                NewRowX = MaestraTable.NewRow()
                                                NewRowX.Item("FileName") = IO.Path.GetFileName(CStr(sRow.Item("Archivo")))
                                            End If
                                            ' The shortened and escaped message replaces any
                                            ' message set earlier, including the duplicate text.
                                            NewRowX.Item("Mensaje") = message

                                        Finally
                                            ' The status defaults to "3" and becomes "1" only when
                                            ' no message was captured.
                                            Alta.Status = "3"
                                            ' Success clears any message the row carried and adds
                                            ' the file name to ListXMLImport, a member list that
                                            ' grows across calls.
                                            If String.IsNullOrEmpty(message) Then
                                                NewRowX.Item("Mensaje") = String.Empty
                                                Alta.Status = "1"
                                                ListXMLImport.Add(CStr(NewRowX.Item("FileName")))
                                            Else
                                                ' Messages containing "Ya existe" come from lower
                                                ' layers. They additionally add the file name to
                                                ' XLMErrorImport.
                                                If message.Contains("Ya existe") Then
                                                    ' The same comma and CRLF format as XMLImportados is
                                                    ' used for this list.
                                                    If String.IsNullOrEmpty(XLMErrorImport) Then
                                                        XLMErrorImport &= String.Format("{0}" & vbCrLf, NewRowX.Item("FileName"))
                                                    Else
                                                        XLMErrorImport &= String.Format(",{0}" & vbCrLf, NewRowX.Item("FileName"))
                                                    End If
                                                End If

                                                ' A duplicate file is added both to the error list
                                                ' and to XMLImportados. The returned text therefore
                                                ' lists duplicates as well as new imports.
                                                If message.Contains("El comprobante ya se encuentra importado, verifique la bitácora.") Then
                                                    If String.IsNullOrEmpty(XMLImportados) Then
                                                        XMLImportados &= String.Format("{0}" & vbCrLf, NewRowX.Item("FileName"))
                                                    Else
                                                        XMLImportados &= String.Format(",{0}" & vbCrLf, NewRowX.Item("FileName"))
                                                    End If
                                                End If
                                                ' Every failure, duplicates included, adds the file
                                                ' name to ListXMLError, another member list that
                                                ' grows across calls.
                                                ListXMLError.Add(CStr(NewRowX.Item("FileName")))
                                                ' This running count is replaced in the outer
                                                ' Finally whenever any detail exists.
                                                BitacoraInfo.NumError += 1
                                            End If

                                            ' The detail keeps the message as it is now. A later
                                            ' failure of the component fill below changes only the
                                            ' UI text, not the detail.
                                            Alta.Mensaje = CStr(NewRowX.Item("Mensaje"))
                                            BitacoraDetails.Add(Alta)
                                            ' A row built in Catch has DBNull here and skips the
                                            ' fill. A row from GetXmlFileInfo was normalized to
                                            ' empty text when nothing was set.
                                            If Not IsDBNull(NewRowX.Item("Estructura")) Then
                                                If Not String.IsNullOrEmpty(CStr(NewRowX.Item("Estructura"))) Then
                                                    Try
                                                        ' The flags are added in a fixed order and the list
                                                        ' carries no names. Keep the order client, supplier,
                                                        ' worker, products, supplier products, worker
                                                        ' products.
                                                        Dim AutoImport As New List(Of Boolean)
                                                        ' The flags come from the configuration read once
                                                        ' for the call, so every file in the run uses the
                                                        ' same settings.
                                                        AutoImport.Add(CFG.AutoImportClient)
                                                        AutoImport.Add(CFG.AutoImportSupplier)
                                                        AutoImport.Add(CFG.AutoImportTrabajador)
                                                        AutoImport.Add(CFG.AutoImportProducts)
                                                        AutoImport.Add(CFG.AutoImportSupplierProducts)
                                                        AutoImport.Add(CFG.AutoImportTrabajadorProducts)

                                                        Dim abc As New CLS_AdditionalComponentsBAL

                                                        ' This overload reads the row's structure text and
                                                        ' RutaXML, so it works for failed files as well as
                                                        ' imported ones.
                                                        abc.FillAdditionalBooks(CStr(NewRowX.Item("Estructura")), CStr(NewRowX.Item("RutaXML")), AutoImport)
                                                    Catch ex As Exception
                                                        ' The full exception text, with its stack trace,
                                                        ' replaces the row message. The UI update below
                                                        ' therefore shows it.
                                                        NewRowX.Item("Mensaje") = ex.ToString()
                                                    End Try

                                                End If
                                            End If
                                            Try
                                                ' RutaXML is deleted for every handled file, whether
                                                ' it succeeded or failed. Deletion errors are
                                                ' ignored.
                                                System.IO.File.Delete(CStr(NewRowX.Item("RutaXML")))
                                            Catch

                                            End Try

                                            ' With ShowAll, the UI row is addressed by its
                                            ' zero-based position across the whole run. Otherwise
                                            ' row 0 is always updated.
                                            If ShowAll Then
                                                ' The index is zero-based: the first handled file
                                                ' updates row 0, and the 1500th updates row 1499.
                                                ' This matches one UI row added per handled file.
                                                Callback.FireEvent(New BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "ActualizarFilaTablaLista", .IntValue = FileNumber - 1, .StrValue = NewRowX.Item("Estatus").ToString(), .MssgGral = CStr(NewRowX.Item("Mensaje"))})
                                            Else
                                                ' Without ShowAll, every update addresses row 0.
                                                ' That fits a UI that keeps only one row at a time.
                                                Callback.FireEvent(New BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "ActualizarFilaTablaLista", .IntValue = 0, .StrValue = NewRowX.Item("Estatus").ToString(), .MssgGral = CStr(NewRowX.Item("Mensaje"))})
                                            End If
                                        End Try

                                        ' This runs after the per-file Finally, so the count grows
                                        ' for successes and failures alike.
                                        FileNumber += 1
                                    Next
                                    ' The insert runs only when Referencias has entries.
                                    ' Referencias is never cleared, so after the first successful
                                    ' file every later chunk also calls InsertBooksG.
                                    Dim get_log As String = If(Referencias.Count > 0, TransInfo.InsertBooksG(), String.Empty)
                                    ' An error message from the insert ends the run.
                                    If Not String.IsNullOrEmpty(get_log) Then Throw New Exception(get_log)
                                    ' The tax authority status check runs only when the insert
                                    ' returned an empty string and the configuration enables
                                    ' validation. It walks every row of TablaMaestra.
                                    If String.IsNullOrEmpty(get_log) AndAlso CFG.ValidarEstatusSAT Then
                                        ' The check walks TablaMaestra, the schema table fetched
                                        ' once for the run, and passes each of its rows to
                                        ' RevisarQRCode.
                                        For Each Row As DataRow In TablaMaestra.Rows
                                            RevisarQRCode(Row)
                                        Next
                                    End If

                                    ' FileNumber - 1 counts every row handled, failures included.
                                    ' It is compared with the files that had a UUID.
                                    If Files.Count - ErrorCount = (FileNumber - 1) Then

                                        ' For example, with 2500 files of which 10 lack a UUID,
                                        ' Realiza becomes True once FileNumber reaches 2491.
                                        Realiza = True
                                    End If
                                Next
                            End While
                        End If

                        ' XMLImportados is a member, so the returned text also contains names
                        ' gathered by earlier calls on the same instance.
                        Return XMLImportados

                    End If
                End If

            Catch ex As Exception
                ' Callers receive only the message, prefixed with the method name.
                Throw New Exception(String.Format("Error CLS_IoXMLBAL.ImportarXMLBULK: ({0})", ex.Message))
            Finally
                ' This runs after success or failure, so the log is always completed.
                If Not BitacoraInfo Is Nothing Then
                    ' The detail list is attached even when it is empty, so a saved log always
                    ' carries the list object.
                    BitacoraInfo.details = BitacoraDetails
                    If Not BitacoraDetails Is Nothing Then
                        If BitacoraDetails.Count > 0 Then
                            ' Files skipped for lacking a UUID have no detail entry, so they
                            ' count as errors. For example, with 10 searched and 8 successful
                            ' details, NumError is 2.
                            BitacoraInfo.NumImportados = BitacoraDetails.FindAll(Function(x As CLS_BitacoraMultiempresa_Info.detailsInfo) (x.Status <> CFDLib.Constantes.cfd.ESTATUSERROR)).Count
                            ' NumBuscados accumulates across calls on the same log, so this
                            ' difference also covers files from earlier calls.
                            BitacoraInfo.NumError = BitacoraInfo.NumBuscados - BitacoraInfo.NumImportados
                        End If
                    End If

                    ' The finish time is written on every call, while the start and execution
                    ' times were set only when the log was created.
                    BitacoraInfo.FechaTerminacion = Date.Now()

                    ' The log is saved only when GuardarBitacora is set.
                    If GuardarBitacora Then
                        ' The save is announced with today's date as the progress detail before
                        ' the log is stored.
                        Callback.FireEvent(New BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "ConsultarNombreMaestro", .MssgGral = "Guardando bitacora", .MssgDet = Date.Now.ToString("dd/MM/yyyy")})
                        Dim Bitacora = New CLS_BitacoraMultiempresa_BAL()
                        ' The log object stays in the member after the save, so a later call adds
                        ' to it instead of starting a new one.
                        Bitacora.Save(BitacoraInfo)
                    End If
                End If
            End Try
        End Function

    End Class

End Namespace

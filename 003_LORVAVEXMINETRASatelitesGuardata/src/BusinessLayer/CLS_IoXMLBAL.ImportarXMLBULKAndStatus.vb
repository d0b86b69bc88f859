Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Complementos
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.Multiempresa
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace BusinessLayer
    Partial Public Class CLS_IoXMLBAL


#Region "Modulo para la importacion de XML"

#Region "Implement Bulk"
        ''' <summary>
        ''' Imports every file in DicFiles in batches of up to 1000. For each file it reads the
        ''' UUID. Files with no UUID, or with a UUID already seen in this call, are counted as
        ''' errors. The rest are checked against stored records, parsed and turned into rows of the
        ''' batch's book tables, which InsertBooksG writes once per batch. Progress goes out through
        ''' Callback as XMLBUSY, UPDATE_XML_BULK and XML_RESULT events. Results pile up in
        ''' class-level state (BitacoraInfo, BitacoraDetails, XMLImportados, ListXMLImport,
        ''' ListXMLError, XLMErrorImport). Each dictionary value is that file's origin flag.
        ''' </summary>
        Public Function ImportarXMLBULKAndStatus(ByVal Callback As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack,
                                        ByVal DicFiles As Dictionary(Of IO.FileInfo, String), ByVal MoveXML As Boolean, Optional ShowAll As Boolean = True) As String
            ' Assigned only in the branch that runs when DicFiles has entries, so an empty
            ' dictionary makes the function return Nothing.
            Dim MssgResult As String
            Dim UUIDsModificar As List(Of String)
            Dim nombreArchivo As String
            Dim dtErro As DataTable
            Dim BookGuardata As LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_gMaestraBAL
            Dim gMaestraDT As CLS_gMaestraDAL
            Dim XmlFileInfo As DataRow
            Dim ConpaniaINFO As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo
            Dim gmaestraObj As CLS_gMaestraInfo
            Dim dtExceptios As DataTable
            Dim dtStatus As DataTable
            Dim dtTax32 As DataTable
            Dim dtTaxRete32 As DataTable
            Dim comprobante_3_2 As cfdv3_2.Comprobante
            Dim comprobante_3_3 As cfdv3_3.Comprobante
            Dim UUID As String
            Dim dsStatus As DataRow()
            Dim ComplementoComercioExteriorList As List(Of CLS_ComercioExteriorInfo)
            ' Collects UUIDs of files that were already stored with status "Vigente" and came in
            ' with origin "0". After every batch is done they go to UpdateStatus_UUIDs in one
            ' call.
            Dim ListaMoverMasivo As List(Of String)
            Dim strListaImportadosMasivos As String
            Dim URLValidacion As String
            Dim tipoDocumento As String
            Dim gComprobanteInfoObj As CLS_gComprobanteInfo
            Dim impuestosTrasladados As List(Of CLS_gTrasladosInfo)
            Dim impuestosRetenidos As List(Of CLS_gRetencionesInfo)
            Dim pagos As List(Of CLS_Pago)
            ' Exit flag for the outer Do loop. It turns True only in the completion check run
            ' after each batch, when the number of processed rows matches the number of usable
            ' files.
            Dim MoverXMLTodos As Boolean
            Dim ErrorMessg As String

            'Objetos al ImportarXml
            Dim rhDatasetOut As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset
            Dim comercioExteriorDatasetOut As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset
            Dim ineDatasetOut As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset
            Dim fideicomisoDatasetOut As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset
            Dim pfintegranteDatasetOut As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset
            Dim pfacreedoDatasetOut As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset
            ' Template table for the per-file result rows. It is passed to GetXmlFileInfo, and its
            ' NewRow supplies a fallback result row when a file fails before GetXmlFileInfo has
            ' given one.
            Dim dtReturn As DataTable = CreateGuardataBook()

            ' Any exception that escapes the per-file handling is rethrown with an "ImportXml
            ' import error:" prefix. The Finally below still updates and saves the log either way.
            Try
                Dim ConfigInfo As CLS_GeneralConfigInfo
                nombreArchivo = String.Empty
                UUID = String.Empty
                MoverXMLTodos = False
                gmaestraObj = New CLS_gMaestraInfo
                BookGuardata = New CLS_gMaestraBAL
                gMaestraDT = New CLS_gMaestraDAL
                Dim gComprobanteDT As New CLS_gComprobanteDAL

                Dim ConpaniaBAL As New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL
                ConpaniaINFO = New CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo
                ' The company Rfc read here goes into each log detail and is stamped into column
                ' 12 of every result row before it is sent to the UI.
                ConpaniaINFO = ConpaniaBAL.GetCompaniaInfo
                UUIDsModificar = New List(Of String)

                ' Every book schema is fetched once, before the batch loop. The same DataTable
                ' objects are registered again in each batch's new BooksList.
                Dim dtMaestraSchema As DataTable = BookGuardata.GetTableSchemaG(gMaestraDT.BookName, ezConnector.ConnectionString)
                Dim dtGC As DataTable = BookGuardata.GetTableSchemaG(gComprobanteDT.BookName, ezConnector.ConnectionString)
                Dim dtGCD As DataTable = BookGuardata.GetTableSchemaG(gComprobanteDT.BookName, "Detalle")
                Dim dtTax32Schema As DataTable = BookGuardata.GetTableSchemaG("gImpuestos32", ezConnector.ConnectionString)
                Dim dtDocumentoRelacionadoSchema As DataTable = BookGuardata.GetTableSchemaG("gDocumentoRelacionado", ezConnector.ConnectionString)
                Dim dtPagoPagoSchema As DataTable = BookGuardata.GetTableSchemaG("gPagoPago", ezConnector.ConnectionString)
                Dim dtPagoDoctoSchema As DataTable = BookGuardata.GetTableSchemaG("gPagoDoctoRelacionado", ezConnector.ConnectionString)
                Dim dtPagoImpuestoSchema As DataTable = BookGuardata.GetTableSchemaG("gPagoImpuesto", ezConnector.ConnectionString)
                Dim dtPagoTrasladoSchema As DataTable = BookGuardata.GetTableSchemaG("gPagoTrasladoImpuesto", ezConnector.ConnectionString)
                Dim dtPagoRetencionSchema As DataTable = BookGuardata.GetTableSchemaG("gPagoRetencionImpuesto", ezConnector.ConnectionString)
                Dim dtTaxRete32Schema As DataTable = BookGuardata.GetTableSchemaG("gImpuestosRetenidos32", ezConnector.ConnectionString)
                Dim dtReciboSchema As DataTable = BookGuardata.GetTableSchemaG("gRecibo", ezConnector.ConnectionString)
                Dim dtTax33Schema As DataTable = BookGuardata.GetTableSchemaG("gImpuestosTrasladadosD", ezConnector.ConnectionString)
                Dim dtComemrcioExteriorSchema As DataTable = BookGuardata.GetTableSchemaG("gComercioExterior", ezConnector.ConnectionString)
                Dim dtMercanciasSchema As DataTable = BookGuardata.GetTableSchemaG("gMercancias", ezConnector.ConnectionString)
                Dim dtDescrpcionEspecificaSchema As DataTable = BookGuardata.GetTableSchemaG("gDescripcionEspecifica", ezConnector.ConnectionString)
                ' These three tables are left as Nothing unless the license check below passes.
                ' They are added to BooksList only under the same check, so the two conditions
                ' must stay in step.
                dtStatus = Nothing
                dtTax32 = Nothing
                dtTaxRete32 = Nothing

                'Modificación para el activo con cuenta SAT.
                'Las validaciones de estatus se necesitan antes de entrar en bloqueo
                If LORVAVEX.PROCNASA.[GLOBAL].CONFIG.CONN_STRING_LICENSE = "Activo" Then
                    ' Loaded only when CONN_STRING_LICENSE is exactly "Activo". Any other value
                    ' leaves these tables as Nothing.
                    dtStatus = BookGuardata.GetTableSchemaG("gEstatusSAT", ezConnector.ConnectionString)
                    dtTax32 = BookGuardata.GetTableSchemaG("gImpuestos32", ezConnector.ConnectionString)
                    dtTaxRete32 = BookGuardata.GetTableSchemaG("gImpuestosRetenidos32", ezConnector.ConnectionString)
                End If
                Dim dtComplementoConceptos As DataTable = BookGuardata.GetTableSchemaG("gComplementoConceptos32", ezConnector.ConnectionString)

                ' Replaced in each batch by the result of GetListaUUIDGStatus. Column 0 of that
                ' result is read as the UUID and column 1 as its stored status.
                dtExceptios = New DataTable

                ListaMoverMasivo = New List(Of String)

                'Crear tabla de errores para las importaciones existentes.
                dtErro = New DataTable
                ' Despite its name, this table holds the usable files of the current batch: path,
                ' UUID and the origin string from the dictionary value. It is cleared at the start
                ' of every batch.
                dtErro.Columns.Add("archivo")
                dtErro.Columns.Add("uuID")
                dtErro.Columns.Add("estatus")
                'Agregamos la información de la bitacora

                If BitacoraInfo Is Nothing Then
                    ' The log object is created only when none exists yet. Repeated calls on the
                    ' same instance therefore add to one log, as the += on NumBuscados shows.
                    BitacoraInfo = New CLS_BitacoraMultiempresa_Info
                    BitacoraInfo.FechaEjecucion = Date.Now
                    BitacoraInfo.FechaInicio = Date.Now
                    BitacoraInfo.FechaFin = Date.Now
                End If
                BitacoraInfo.RFC = ConpaniaINFO.Rfc
                BitacoraInfo.NumBuscados += DicFiles.Count
                ' Created lazily like BitacoraInfo, so details from several calls end up in the
                ' same list.
                If BitacoraDetails Is Nothing Then
                    BitacoraDetails = New List(Of CLS_BitacoraMultiempresa_Info.detailsInfo)
                End If

                If DicFiles IsNot Nothing AndAlso DicFiles.Count > 0 Then
                    Dim GConfigBAL As New CLS_GeneralConfigBAL
                    ConfigInfo = GConfigBAL.GetGeneralConfig

                    ' When MoveXML is False both paths are empty strings, and the empty error path
                    ' is what GetXmlFileInfo receives.
                    Dim PathXMLError As String = IIf(MoveXML, ConfigInfo.ImportErrorPath, String.Empty)
                    Dim PathXMLProcesados As String = IIf(MoveXML, ConfigInfo.ImportProcesedPath, String.Empty)

                    Dim tasaDInfo As New CLS_gTrasladosInfo
                    Dim tasaRInfo As New CLS_gRetencionesInfo
                    ' Starts at 1 and rises once per processed row across all batches. It is the
                    ' 1-based position in progress messages, and countImportados - 1 is both the
                    ' XML_RESULT index and the processed count used by the completion check.
                    Dim countImportados As Integer = 1
                    ' Comma-separated list of single-quoted UUIDs with inner quotes doubled. For
                    ' example, A and B'x give "'A', 'B''x'". It is never reset between batches, so
                    ' duplicates are detected across the whole call, and each batch's status query
                    ' receives the list built so far.
                    Dim listadeUUIDS As String = String.Empty
                    ' Counts skipped files: those whose UUID could not be read and those whose
                    ' UUID was already listed. Such files get no log detail and no XML_RESULT
                    ' event.
                    Dim ContErrores As Integer = 0
                    If DicFiles.Count > 0 Then
                        ' Repeats the full batch pass until the completion check sets
                        ' MoverXMLTodos. In the normal case one pass is enough, because after the
                        ' last batch the processed count equals DicFiles.Count minus ContErrores.
                        Do While MoverXMLTodos <> True

                            ' i is the start index of each batch. With 2500 files the batches
                            ' start at 0, 1000 and 2000.
                            For i As Integer = 0 To DicFiles.Count - 1 Step 1000

                                dtErro.Clear()
                                Dim j As Integer = 0
                                Do
                                    ' The bound is tested before any access, so the last batch
                                    ' stops early. For example, with i = 2000 and 2500 files the
                                    ' loop leaves when j reaches 500, and DicFiles is never
                                    ' indexed past its end.
                                    If (i + j) = DicFiles.Count Then
                                        Exit Do
                                    End If

                                    ' j + 1 is the position inside the current batch, so with i =
                                    ' 1000 and j = 0 the message reads "Buscando 1 de 2500".
                                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "XMLBUSY", .MssgGral = "Buscando XML", .MssgDet = String.Format("Buscando {0} de {1}", j + 1, DicFiles.Count)})
                                    ' Keys and Values of a Dictionary enumerate in the same order,
                                    ' so the same index i + j pairs each file with its own origin
                                    ' string.
                                    Dim pathXMLbase As IO.FileInfo = DicFiles.Keys(i + j)
                                    Dim UUIDArchivo As String = Me.GetUUID(pathXMLbase.FullName)
                                    Dim Origen As String = DicFiles.Values(i + j)
                                    ' A file whose UUID cannot be read is counted in ContErrores
                                    ' and gets no row in dtErro, so nothing else happens to it.
                                    If String.IsNullOrEmpty(UUIDArchivo) Then
                                        ContErrores += 1
                                    Else
                                        ' The duplicate test looks for the quoted, escaped form of
                                        ' the UUID in the list built so far. A UUID seen in an
                                        ' earlier batch is therefore also rejected and counted as
                                        ' an error.
                                        If listadeUUIDS.Contains("'" & UUIDArchivo.Replace("'", "''") & "'") = False Then
                                            Dim newRow As DataRow = dtErro.NewRow
                                            newRow("archivo") = pathXMLbase.FullName
                                            newRow("uuID") = UUIDArchivo
                                            newRow("estatus") = Origen
                                            dtErro.Rows.Add(newRow)
                                            'Construccion del listado de uuids
                                            If String.IsNullOrEmpty(listadeUUIDS) Then
                                                listadeUUIDS = "'" & newRow("uuID").ToString.Replace("'", "''") & "'"
                                            Else
                                                listadeUUIDS = listadeUUIDS & ", '" & newRow("uuID").ToString.Replace("'", "''") & "'"
                                            End If
                                        Else
                                            ContErrores += 1
                                        End If
                                    End If
                                    j += 1
                                Loop While j <= 999

                                ' Overwrites NumError with the running skip count. The Finally
                                ' later recomputes NumError from the log details whenever any
                                ' exist.
                                BitacoraInfo.NumError = ContErrores

                                ' Queries stored status for every UUID in the cumulative list. The
                                ' per-file duplicate test below runs a Select on uuID against this
                                ' result.
                                dtExceptios = gMaestraDT.GetListaUUIDGStatus(listadeUUIDS)

                                ' Each batch gets a fresh DAL with its own BooksList and counters,
                                ' and InsertBooksG writes that batch once all of its files have
                                ' been processed.
                                Dim BookGuardataDAL As New CLS_gMaestraDAL

                                BookGuardataDAL.BooksList = New List(Of CLS_gMaestraDAL.GuardataBooks)
                                BookGuardataDAL.BooksList.Add(BookGuardataDAL.AddDTToProcessG(dtMaestraSchema, gMaestraDT.BookName)) 'Maestra
                                BookGuardataDAL.BooksList.Add(BookGuardataDAL.AddDTToProcessG(dtGC, gComprobanteDT.BookName)) 'gComprobante
                                BookGuardataDAL.BooksList.Add(BookGuardataDAL.AddDTToProcessG(dtGCD, gComprobanteDT.BookDetailName)) 'gComprobanteDetalle
                                BookGuardataDAL.BooksList.Add(BookGuardataDAL.AddDTToProcessG(dtTax32Schema, "gImpuestos32")) 'gImpuestos32
                                BookGuardataDAL.BooksList.Add(BookGuardataDAL.AddDTToProcessG(dtDocumentoRelacionadoSchema, "gDocumentoRelacionado")) 'gDocumentoRelacionado
                                'Pago 1.0
                                BookGuardataDAL.BooksList.Add(BookGuardataDAL.AddDTToProcessG(dtPagoPagoSchema, "gPagoPago")) 'gPagoPago
                                BookGuardataDAL.BooksList.Add(BookGuardataDAL.AddDTToProcessG(dtPagoDoctoSchema, "gPagoDoctoRelacionado")) 'gPagoDoctoRelacionado
                                BookGuardataDAL.BooksList.Add(BookGuardataDAL.AddDTToProcessG(dtPagoImpuestoSchema, "gPagoImpuesto")) 'gPagoImpuesto
                                BookGuardataDAL.BooksList.Add(BookGuardataDAL.AddDTToProcessG(dtPagoTrasladoSchema, "gPagoTrasladoImpuesto")) 'gPagoTrasladoImpuesto
                                BookGuardataDAL.BooksList.Add(BookGuardataDAL.AddDTToProcessG(dtPagoRetencionSchema, "gPagoRetencionImpuesto")) 'gPagoRetencionImpuesto
                                BookGuardataDAL.BooksList.Add(BookGuardataDAL.AddDTToProcessG(dtReciboSchema, "gRecibo")) 'gRecibo
                                'Pago 1.0
                                BookGuardataDAL.BooksList.Add(BookGuardataDAL.AddDTToProcessG(dtTaxRete32Schema, "gImpuestosRetenidos32")) 'gImpuestosRetenidos32

                                BookGuardataDAL.BooksList.Add(BookGuardataDAL.AddDTToProcessG(dtTax33Schema, "gImpuestosTrasladadosD")) 'gImpuestosTrasladadosD
                                BookGuardataDAL.BooksList.Add(BookGuardataDAL.AddDTToProcessG(dtComemrcioExteriorSchema, "gComercioExterior")) 'gComercioExterior
                                BookGuardataDAL.BooksList.Add(BookGuardataDAL.AddDTToProcessG(dtMercanciasSchema, "gMercancias")) 'gMercancias
                                BookGuardataDAL.BooksList.Add(BookGuardataDAL.AddDTToProcessG(dtDescrpcionEspecificaSchema, "gDescripcionEspecifica")) 'gDescripcionEspecifica

                                ' Uses the same license check that loaded these tables, so they
                                ' are never registered as Nothing.
                                If LORVAVEX.PROCNASA.[GLOBAL].CONFIG.CONN_STRING_LICENSE = "Activo" Then
                                    BookGuardataDAL.BooksList.Add(BookGuardataDAL.AddDTToProcessG(dtStatus, "gEstatusSAT"))
                                    BookGuardataDAL.BooksList.Add(BookGuardataDAL.AddDTToProcessG(dtTax32, "gImpuestos32"))
                                    BookGuardataDAL.BooksList.Add(BookGuardataDAL.AddDTToProcessG(dtTaxRete32, "gImpuestosRetenidos32"))

                                End If
                                BookGuardataDAL.BooksList.Add(BookGuardataDAL.AddDTToProcessG(dtComplementoConceptos, "gComplementoConceptos32"))

                                ' Counters restart at zero for each batch. The payroll code below
                                ' treats IdMaestra - 1 and IdComprobante - 1 as the index of the
                                ' last row in the maestra and gComprobante tables, so these values
                                ' must track the rows of this batch's tables.
                                BookGuardataDAL.IdMaestra = 0
                                BookGuardataDAL.IdComprobante = 0
                                BookGuardataDAL.IdImpuestoTras = 0
                                BookGuardataDAL.IdImpuestoRet = 0
                                'Pago
                                BookGuardataDAL.IdPago = 0
                                BookGuardataDAL.IdPagoDocto = 0
                                BookGuardataDAL.IdPagoImpuesto = 0
                                BookGuardataDAL.IdPagoRet = 0
                                BookGuardataDAL.IdPagoTras = 0
                                BookGuardataDAL.IdRecibo = 0
                                BookGuardataDAL.IdBitacora = 0
                                'End Pago
                                BookGuardataDAL.IdComercioExterior = 0
                                BookGuardataDAL.IdComercioExteriorMercancia = 0
                                BookGuardataDAL.IdMercanciaDescripcionEspecifica = 0
                                For Each row As DataRow In dtErro.Rows
                                    ' An empty ErrorMessg on reaching the Finally is what marks
                                    ' the file as imported. Only the inner Catch fills it.
                                    ErrorMessg = String.Empty


                                    Dim bitacoraDetailObj As New CLS_BitacoraMultiempresa_Info.detailsInfo

                                    ' The inner Catch turns any failure for this file into an
                                    ' error message. The outer Finally then always writes the log
                                    ' detail, the optional complement import, the file delete and
                                    ' the XML_RESULT event, so one bad file does not stop the
                                    ' batch.
                                    Try
                                        Try
                                            bitacoraDetailObj.Archivo = CType(row("archivo"), String)
                                            bitacoraDetailObj.RealizadoPor = LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Nombre
                                            bitacoraDetailObj.FechaCreacion = Date.Now
                                            bitacoraDetailObj.RFCEmpresa = ConpaniaINFO.Rfc
                                            bitacoraDetailObj.UUID = CType(row("uuID"), String)

                                            ' The origin is either numeric or boolean text.
                                            ' Numeric text is converted through Int64, so "0"
                                            ' gives False and "2" gives True. Other text goes
                                            ' through CBool, so "True" works, and anything else
                                            ' throws into the inner Catch.
                                            Dim OrigenArchivo As String = row("estatus").ToString
                                            Dim movVar As Boolean
                                            If IsNumeric(OrigenArchivo) Then
                                                movVar = Convert.ToBoolean(Convert.ToInt64(OrigenArchivo))
                                            Else
                                                movVar = CBool(OrigenArchivo)
                                            End If

                                            XmlFileInfo = Nothing
                                            ' Returns a result row shaped like dtReturn. Column 1
                                            ' carries any message from reading the file, column 10
                                            ' the path used in the result lists, and columns 13,
                                            ' 16 and 17 are read further down.
                                            XmlFileInfo = Me.GetXmlFileInfo(ConfigInfo.TipoFecha, CType(row("archivo"), String), PathXMLError, dtReturn, Nothing, movVar)

                                            ' Two read-failure messages are turned into a "not
                                            ' found" error. The row is still sent to the UI
                                            ' through UPDATE_XML_BULK before the exception is
                                            ' raised. The NumError increment here is later
                                            ' overwritten by the recount in the Finally when log
                                            ' details exist.
                                            URLValidacion = XmlFileInfo(1).ToString
                                            If URLValidacion.Contains("Imposible acceder al archivo") _
                                                Or URLValidacion = "No se puede encontrar el archivo" Then

                                                XmlFileInfo(1) = "El archivo XML no fue encontrado en el disco negro."
                                                XmlFileInfo(5) = 2
                                                BitacoraInfo.NumError += 1
                                                XmlFileInfo(12) = ConpaniaINFO.Rfc
                                                Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATE_XML_BULK", .Obj = XmlFileInfo})

                                                Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "XMLBUSY", .MssgGral = String.Format("Importando {0} de {1}", countImportados, DicFiles.Count - ContErrores), .MssgDet = CType(row("uuID"), String)})
                                                Throw New Exception("El archivo XML no fue encontrado en el disco negro.")

                                            End If

                                            ' Normalizes column 17 to an empty string so the
                                            ' complement import in the Finally is skipped for this
                                            ' file.
                                            If XmlFileInfo(17) Is System.DBNull.Value OrElse String.IsNullOrEmpty(CStr(XmlFileInfo(17))) Then
                                                XmlFileInfo(17) = String.Empty
                                            End If

                                            ' The row is stamped and sent to the UI before the
                                            ' duplicate and parsing checks, so the UI has an entry
                                            ' even for files that fail later.
                                            XmlFileInfo(12) = ConpaniaINFO.Rfc
                                            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATE_XML_BULK", .Obj = XmlFileInfo})

                                            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "XMLBUSY", .MssgGral = String.Format("Importando {0} de {1}", countImportados, DicFiles.Count - ContErrores), .MssgDet = CType(row("uuID"), String)})

                                            ComplementoComercioExteriorList = ComplementoComercioExteriorInfoFile
                                            nombreArchivo = CType(row("archivo"), String)

                                            ' A match in the stored-status result means the UUID
                                            ' is already registered. The exact exception text
                                            ' raised for that case is matched again in the Finally
                                            ' so the file still appears in XMLImportados.
                                            dsStatus = dtExceptios.Select(String.Format("uuID='{0}'", XmlFileInfo("uuID")))
                                            If dsStatus.Count > 0 Then
                                                dsStatus(0)(1).ToString()
                                                ' Only an existing "Vigente" record combined with
                                                ' origin exactly "0" queues the UUID for the bulk
                                                ' status update. A numeric origin such as "00" does
                                                ' not match.
                                                If dsStatus(0)(1).ToString() = "Vigente" And OrigenArchivo = "0" Then
                                                    ListaMoverMasivo.Add(dsStatus(0)(0).ToString)
                                                End If
                                                XmlFileInfo(1) = String.Format("El comprobante ya se encuentra registrado con el estatus {0}. Fecha de Verificación:{1}",
                                                                            XmlFileInfo(16), XmlFileInfo(13))
                                                XmlFileInfo(5) = 2
                                                BitacoraInfo.NumError += 1
                                                Throw New Exception("El comprobante ya se encuentra registrado.")
                                            End If

                                            ' When IsValid returns False this whole block is
                                            ' skipped and nothing is thrown. ErrorMessg stays
                                            ' empty, so the Finally records the file as imported
                                            ' without any book rows being built.
                                            If Me.IsValid(nombreArchivo) Then

                                                comprobante_3_3 = New cfdv3_3.Comprobante
                                                comprobante_3_2 = New cfdv3_2.Comprobante

                                                ' The XML text is set on the current gmaestraObj,
                                                ' which is passed to CreategComprobanteObject here.
                                                ' Both branches below then replace gmaestraObj with
                                                ' a new object from CreategMaestraObject.
                                                gmaestraObj.XML = Me.ReadTextFile(nombreArchivo, Nothing)

                                                gComprobanteInfoObj = New CLS_gComprobanteInfo

                                                gComprobanteInfoObj = Me.CreategComprobanteObject(Nothing, gmaestraObj, 0)

                                                ' Versions "3.3" and "4.0" both use the cfdv3_3
                                                ' loader and ReadDescuento40. Any other value takes
                                                ' the cfdv3_2 path.
                                                tipoDocumento = XmlFileInfo("Version")

                                                If tipoDocumento = "3.3" OrElse tipoDocumento = "4.0" Then
                                                    comprobante_3_3 = cfdv3_3.Comprobante.LoadFromFile(nombreArchivo)

                                                    gmaestraObj = Me.CreategMaestraObject(XmlFileInfo)


                                                    gComprobanteInfoObj = Me.CreategComprobanteObject3_3(gComprobanteInfoObj, comprobante_3_3, nombreArchivo)

                                                    gmaestraObj.Descuento = Me.ReadDescuento40(comprobante_3_3)
                                                    UUID = gmaestraObj.uuid
                                                Else
                                                    comprobante_3_2 = cfdv3_2.Comprobante.LoadFromFile(nombreArchivo)
                                                    gmaestraObj = Me.CreategMaestraObject(XmlFileInfo)
                                                    Me.SetImpuestoISH(gmaestraObj, comprobante_3_2)


                                                    gComprobanteInfoObj = Me.CreategComprobanteObject(gComprobanteInfoObj, comprobante_3_2, nombreArchivo)
                                                    UUID = gmaestraObj.uuid

                                                    gmaestraObj.Descuento = Me.ReadDescuento32(comprobante_3_2)
                                                End If

                                                ' A message left in column 1 by GetXmlFileInfo
                                                ' aborts the file here, after parsing but before any
                                                ' book rows are built.
                                                If Not String.IsNullOrEmpty(XmlFileInfo(1).ToString) Then
                                                    Throw New Exception(XmlFileInfo(1).ToString)
                                                End If

                                                'Se obtienen los impuestos trasladados y retenidos del xml.
                                                impuestosTrasladados = If(tipoDocumento = "3.2", gMaestraDT.GetImpuestosTrasladados32G(comprobante_3_2), gMaestraDT.GetImpuestosTrasladados33G(comprobante_3_3))
                                                impuestosRetenidos = If(tipoDocumento = "3.2", gMaestraDT.GetImpuestosRetenidos32G(comprobante_3_2), gMaestraDT.GetImpuestosRetenidos33G(comprobante_3_3))
                                                ' Payments are read only for 3.3 and 4.0. On the 3.2
                                                ' path pagos stays Nothing, which is safe only
                                                ' because Count is checked solely inside the 3.3/4.0
                                                ' branch.
                                                pagos = If(tipoDocumento = "3.3" OrElse tipoDocumento = "4.0", gMaestraDT.GetPagosG(nombreArchivo), Nothing)
                                                ' Each BuildDataBooksG call returns error text,
                                                ' empty on success. Non-empty text becomes the
                                                ' file's error. A version that is neither "3.2" nor
                                                ' "3.3"/"4.0" reaches neither build call.
                                                If tipoDocumento = "3.2" Then
                                                    Dim strBuild = BookGuardataDAL.BuildDataBooksG(gmaestraObj, gComprobanteInfoObj, impuestosTrasladados, impuestosRetenidos, pagos, ComplementoComercioExteriorList, String.Empty, Nothing, Nothing)
                                                    If Not String.IsNullOrEmpty(strBuild) Then
                                                        Throw New Exception(strBuild)
                                                    End If
                                                End If
                                                If tipoDocumento = "3.3" OrElse tipoDocumento = "4.0" Then
                                                    ' With no payments the comprobante is built once,
                                                    ' passing the empty list.
                                                    If pagos.Count = 0 Then
                                                        Dim _strBuild = BookGuardataDAL.BuildDataBooksG(gmaestraObj, gComprobanteInfoObj, impuestosTrasladados, impuestosRetenidos, pagos, ComplementoComercioExteriorList, String.Empty, Nothing, Nothing)
                                                        If Not String.IsNullOrEmpty(_strBuild) Then
                                                            Throw New Exception(_strBuild)
                                                        End If
                                                    Else
                                                        ' Each payment is built as its own set of rows. The
                                                        ' first keeps the original UUID and later ones get
                                                        ' an index suffix, so "ABC" with three payments
                                                        ' gives "ABC", "ABC_1" and "ABC_2". gmaestraObj.uuid
                                                        ' keeps the last suffixed value afterwards and feeds
                                                        ' the payroll UUIDs below, while UUID keeps the
                                                        ' unsuffixed value.
                                                        Dim UUIDCType = gmaestraObj.uuid
                                                        For i_pago = 0 To pagos.Count - 1
                                                            Dim pagosIndex As New List(Of CLS_Pago)
                                                            pagosIndex.Add(pagos(i_pago))
                                                            If i_pago > 0 Then
                                                                gmaestraObj.uuid = String.Format("{0}_{1}", UUIDCType, i_pago.ToString)
                                                                gComprobanteInfoObj.UUID = String.Format("{0}_{1}", UUIDCType, i_pago.ToString)
                                                            End If
                                                            Dim strBuild = BookGuardataDAL.BuildDataBooksG(gmaestraObj, gComprobanteInfoObj, impuestosTrasladados, impuestosRetenidos, pagosIndex, ComplementoComercioExteriorList, String.Empty, Nothing, Nothing)
                                                            If Not String.IsNullOrEmpty(strBuild) Then
                                                                Throw New Exception(strBuild)
                                                            End If
                                                        Next
                                                    End If

                                                End If

                                                Dim CLSRecibo As New CLS_ReciboBAL

                                                ' cfd is filled only for "Emitido" documents. It
                                                ' serves as the 3.2-shaped comprobante that the
                                                ' CLS_ReciboBAL payroll readers receive.
                                                Dim cfd = New cfdv3_2.Comprobante()
                                                Dim oNomena As New CFDLib.Entities.NominaEntity
                                                If gmaestraObj.Origen = "Emitido" Then
                                                    ' A 3.3/4.0 comprobante is copied field by field
                                                    ' into the 3.2 shape. Receptor address fields are
                                                    ' set to empty strings, and ClaveUnidad fills
                                                    ' unidad.
                                                    If (tipoDocumento = "3.3" OrElse tipoDocumento = "4.0") Then
                                                        cfd.Complemento = New cfdv3_2.ComprobanteComplemento
                                                        cfd.Complemento.Any = comprobante_3_3.Complemento.Any

                                                        cfd.Emisor = New cfdv3_2.ComprobanteEmisor
                                                        cfd.Emisor.rfc = comprobante_3_3.Emisor.Rfc
                                                        cfd.Emisor.nombre = comprobante_3_3.Emisor.Nombre
                                                        cfd.Receptor = New cfdv3_2.ComprobanteReceptor
                                                        cfd.Receptor.rfc = comprobante_3_3.Receptor.Rfc
                                                        cfd.Receptor.nombre = comprobante_3_3.Receptor.Nombre
                                                        cfd.Receptor.Domicilio = New cfdv3_2.t_Ubicacion
                                                        cfd.Receptor.Domicilio.calle = String.Empty
                                                        cfd.Receptor.Domicilio.noExterior = String.Empty
                                                        cfd.Receptor.Domicilio.noInterior = String.Empty
                                                        cfd.Receptor.Domicilio.referencia = String.Empty
                                                        cfd.Receptor.Domicilio.colonia = String.Empty
                                                        cfd.Receptor.Domicilio.localidad = String.Empty
                                                        cfd.Receptor.Domicilio.municipio = String.Empty
                                                        cfd.Receptor.Domicilio.estado = String.Empty
                                                        cfd.Receptor.Domicilio.pais = String.Empty
                                                        cfd.Receptor.Domicilio.codigoPostal = String.Empty

                                                        cfd.serie = comprobante_3_3.Serie
                                                        cfd.folio = comprobante_3_3.Folio
                                                        cfd.Moneda = comprobante_3_3.Moneda
                                                        cfd.TipoCambio = comprobante_3_3.TipoCambio.ToString
                                                        cfd.metodoDePago = comprobante_3_3.MetodoPago
                                                        cfd.condicionesDePago = comprobante_3_3.CondicionesDePago
                                                        cfd.formaDePago = comprobante_3_3.FormaPago
                                                        cfd.subTotal = comprobante_3_3.SubTotal
                                                        cfd.total = comprobante_3_3.Total
                                                        cfd.Conceptos = New List(Of cfdv3_2.ComprobanteConcepto)
                                                        For Each item_c_33 In comprobante_3_3.Conceptos
                                                            Dim cf As New cfdv3_2.ComprobanteConcepto
                                                            cf.cantidad = item_c_33.Cantidad
                                                            cf.descripcion = item_c_33.Descripcion
                                                            cf.importe = item_c_33.Importe
                                                            cf.noIdentificacion = item_c_33.NoIdentificacion
                                                            cf.unidad = item_c_33.ClaveUnidad
                                                            cf.valorUnitario = item_c_33.ValorUnitario
                                                            cfd.Conceptos.Add(cf)
                                                        Next
                                                        ' Indexing the first concept means an XML with no
                                                        ' Conceptos throws here, and the inner Catch reports
                                                        ' it as an error for that file. The same description
                                                        ' is later written into the maestra "cfd" column.
                                                        cfd.Conceptos(0).descripcion = comprobante_3_3.Conceptos(0).Descripcion
                                                    Else
                                                        cfd = comprobante_3_2
                                                    End If

                                                    'Crear el dataset nomina
                                                    Dim dataSet As New DataSet
                                                    ' A ReadXml failure is ignored. The dataset then has
                                                    ' no "Comprobante" table, so the check below skips
                                                    ' payroll processing.
                                                    Try
                                                        dataSet.ReadXml(nombreArchivo)
                                                    Catch ex As Exception

                                                    End Try

                                                    'Obtenemos el BookDataset de nomina "Recibo"
                                                    'Valida que exista la version 1.2 de nomina para realizar la lectura
                                                    Dim listbookDatasets As New List(Of CoreFoundation.eBook.BusinessLayer.CLS_BookDataset)
                                                    ' Payroll is read only when the XML has a
                                                    ' Comprobante table with at least one row and a
                                                    ' Version column. A version of exactly "3.2" yields
                                                    ' a single dataset; any other version goes through
                                                    ' the Nomina 1.2 reader, which may return several.
                                                    If Not dataSet Is Nothing AndAlso dataSet.Tables.Contains("Comprobante") AndAlso dataSet.Tables("Comprobante").Rows.Count > 0 AndAlso dataSet.Tables("Comprobante").Columns.Contains("Version") Then
                                                        If dataSet.Tables("Comprobante").Rows(0)("Version").ToString <> "3.2" Then
                                                            listbookDatasets = CLSRecibo.GetNomina12BookDataSet_List(nombreArchivo, cfd, gmaestraObj.uuid)
                                                        Else
                                                            Dim bookDataset As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset = CLSRecibo.GetNominaBookDataSet(nombreArchivo, cfd, gmaestraObj.uuid)
                                                            listbookDatasets.Add(bookDataset)
                                                        End If
                                                    End If

                                                    If listbookDatasets.Count > 0 Then
                                                        'Procesamos el bookDataset
                                                        Dim IndexRecibo As Integer = 0
                                                        For Each item_b In listbookDatasets

                                                            ' Each dataset is one payroll receipt. The first
                                                            ' reuses the maestra and gComprobante rows already
                                                            ' built, and each later one gets cloned rows keyed
                                                            ' by IndexRecibo.
                                                            Dim uuid_r = If(Not String.IsNullOrEmpty(item_b.HeaderTable.Rows(0)("UUID").ToString), item_b.HeaderTable.Rows(0)("UUID").ToString, String.Empty)

                                                            If IndexRecibo > 0 Then
                                                                ' For later receipts the base UUID, meaning
                                                                ' gmaestraObj.uuid with "_0" removed, is replaced by
                                                                ' base_index. Header UUID "ABC" with base "ABC" and
                                                                ' IndexRecibo 2 becomes "ABC_2".
                                                                uuid_r = uuid_r.Replace(gmaestraObj.uuid.Replace("_0", String.Empty), String.Format("{0}_{1}", gmaestraObj.uuid.Replace("_0", String.Empty), IndexRecibo.ToString))
                                                            End If

                                                            'Fecha de Pago
                                                            Dim FechaPago = If(String.IsNullOrEmpty(item_b.HeaderTable.Rows(0)("FechaUltimoPago").ToString), String.Empty, Convert.ToDateTime(item_b.HeaderTable.Rows(0)("FechaUltimoPago")).ToString("yyyy-MM-dd"))
                                                            'version
                                                            Dim version_ = If(Not String.IsNullOrEmpty(item_b.HeaderTable.Rows(0)("Metodo").ToString), item_b.HeaderTable.Rows(0)("Metodo").ToString, String.Empty)

                                                            'Poblamos los DT con el contenido de XML
                                                            ' Recibo
                                                            For Each rowR As DataRow In item_b.HeaderTable.Rows
                                                                ' One Recibo row is built per header row. Column 5
                                                                ' takes the running IdRecibo, which rises by one per
                                                                ' row added, and the fixed positions depend on the
                                                                ' column order of dtReciboSchema.
                                                                Dim RowRecibo As DataRow = dtReciboSchema.NewRow
                                                                RowRecibo(5) = BookGuardataDAL.IdRecibo
                                                                RowRecibo(2) = 0
                                                                RowRecibo(1) = DateTime.Now.ToString("yyyy-MM-dd")
                                                                RowRecibo(3) = LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Iniciales
                                                                RowRecibo(15) = 0
                                                                RowRecibo(4) = 0
                                                                RowRecibo(6) = 1
                                                                RowRecibo("UUID") = uuid_r
                                                                RowRecibo(23) = 0
                                                                ' Links the receipt to a gComprobante row by index.
                                                                ' The first receipt points at IdComprobante - 1, the
                                                                ' row just built. Later receipts point at
                                                                ' IdComprobante, which is the index the clone added
                                                                ' below receives. With one existing row
                                                                ' (IdComprobante = 1), receipt 0 gets 0 and receipt
                                                                ' 1 gets 1.
                                                                RowRecibo(31) = BookGuardataDAL.IdComprobante - If(IndexRecibo = 0, 1, 0)

                                                                ' Each source column is copied only when the header
                                                                ' table has it; otherwise DBNull is written, so a
                                                                ' header missing a column never throws.
                                                                RowRecibo("cfd") = If(rowR.Table.Columns.Contains("cfd"), rowR("cfd"), DBNull.Value)
                                                                RowRecibo(28) = If(rowR.Table.Columns.Contains("Serie"), rowR("Serie"), DBNull.Value)
                                                                RowRecibo(62) = If(rowR.Table.Columns.Contains("NumProveedor"), rowR("NumProveedor"), DBNull.Value)
                                                                RowRecibo(38) = If(rowR.Table.Columns.Contains("NumEmpleado"), rowR("NumEmpleado"), DBNull.Value)
                                                                RowRecibo(72) = If(rowR.Table.Columns.Contains("SalarioBaseCotApor"), rowR("SalarioBaseCotApor"), DBNull.Value)
                                                                RowRecibo("Version") = If(rowR.Table.Columns.Contains("Version"), rowR("Version"), DBNull.Value)
                                                                RowRecibo(47) = If(rowR.Table.Columns.Contains("Version"), rowR("Version"), DBNull.Value)
                                                                RowRecibo(32) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(48) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(71) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(81) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(82) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(79) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(53) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(34) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(37) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(52) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(83) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(26) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(68) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(29) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(30) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(50) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(36) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(49) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(17) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(16) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(39) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(77) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(55) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo("Metodo") = If(rowR.Table.Columns.Contains("Metodo"), rowR("Metodo"), DBNull.Value)
                                                                RowRecibo(80) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(66) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(60) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(61) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(35) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(67) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(57) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(70) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(74) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(59) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(73) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(76) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(64) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(63) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(7) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(84) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(20) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(27) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(85) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(10) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(14) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(19) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(11) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo("FechaUltimoPago") = If(rowR.Table.Columns.Contains("FechaUltimoPago"), rowR("FechaUltimoPago"), DBNull.Value)
                                                                RowRecibo(58) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                ' A non-empty value is reparsed with
                                                                ' Convert.ToDateTime and stored as yyyy-MM-dd. Text
                                                                ' that is not a date throws, and the inner Catch
                                                                ' turns it into an error for the file.
                                                                If Not String.IsNullOrEmpty(RowRecibo(58).ToString) Then
                                                                    RowRecibo(58) = Convert.ToDateTime(rowR("Acumula")).ToString("yyyy-MM-dd")
                                                                End If
                                                                RowRecibo(9) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(13) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(18) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(51) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(65) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(33) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                RowRecibo(86) = If(rowR.Table.Columns.Contains("Acumula"), rowR("Acumula"), DBNull.Value)
                                                                'Nomina 12
                                                                RowRecibo("RegistroPatronal") = If(rowR.Table.Columns.Contains("RegistroPatronal"), rowR("RegistroPatronal"), DBNull.Value)
                                                                RowRecibo("Puesto") = If(rowR.Table.Columns.Contains("Puesto"), rowR("Puesto"), DBNull.Value)
                                                                RowRecibo("Curp") = If(rowR.Table.Columns.Contains("Curp"), rowR("Curp"), DBNull.Value)
                                                                RowRecibo("RiesgoPuesto") = If(rowR.Table.Columns.Contains("RiesgoPuesto"), rowR("RiesgoPuesto"), DBNull.Value)
                                                                RowRecibo("FechaInicioRelLaboral") = If(rowR.Table.Columns.Contains("FechaInicioRelLaboral"), rowR("FechaInicioRelLaboral"), DBNull.Value)
                                                                RowRecibo("TipoContrato") = If(rowR.Table.Columns.Contains("TipoContrato"), rowR("TipoContrato"), DBNull.Value)
                                                                RowRecibo("Antigüedad") = If(rowR.Table.Columns.Contains("Antigüedad"), rowR("Antigüedad"), DBNull.Value)
                                                                RowRecibo("ClaveEntFed") = If(rowR.Table.Columns.Contains("ClaveEntFed"), rowR("ClaveEntFed"), DBNull.Value)
                                                                RowRecibo("Departamento") = If(rowR.Table.Columns.Contains("Departamento"), rowR("Departamento"), DBNull.Value)
                                                                RowRecibo("Clabe") = If(rowR.Table.Columns.Contains("Clabe"), rowR("Clabe"), DBNull.Value)
                                                                RowRecibo("Banco") = If(rowR.Table.Columns.Contains("Banco"), rowR("Banco"), DBNull.Value)
                                                                RowRecibo("FechaInicialPagoToString") = If(rowR.Table.Columns.Contains("FechaInicialPagoToString"), rowR("FechaInicialPagoToString"), DBNull.Value)
                                                                RowRecibo("TipoJornada") = If(rowR.Table.Columns.Contains("TipoJornada"), rowR("TipoJornada"), DBNull.Value)
                                                                RowRecibo("TipoRegimen") = If(rowR.Table.Columns.Contains("TipoRegimen"), rowR("TipoRegimen"), DBNull.Value)
                                                                RowRecibo("FechaFinalPagoToString") = If(rowR.Table.Columns.Contains("FechaFinalPagoToString"), rowR("FechaFinalPagoToString"), DBNull.Value)
                                                                RowRecibo("FechaEmisionTimbrado") = If(rowR.Table.Columns.Contains("FechaEmisionTimbrado"), rowR("FechaEmisionTimbrado"), DBNull.Value)
                                                                RowRecibo("DiasTrabajados") = If(rowR.Table.Columns.Contains("DiasTrabajados"), rowR("DiasTrabajados"), DBNull.Value)
                                                                RowRecibo("SueldoMensual") = If(rowR.Table.Columns.Contains("SueldoMensual"), rowR("SueldoMensual"), DBNull.Value)
                                                                RowRecibo("Origen") = If(rowR.Table.Columns.Contains("Origen"), rowR("Origen"), DBNull.Value)
                                                                RowRecibo("TipoDeComprobante") = If(rowR.Table.Columns.Contains("TipoDeComprobante"), rowR("TipoDeComprobante"), DBNull.Value)
                                                                RowRecibo("NoRecibo") = If(rowR.Table.Columns.Contains("NoRecibo"), rowR("NoRecibo"), DBNull.Value)
                                                                RowRecibo("OrigenRecurso") = If(rowR.Table.Columns.Contains("OrigenRecurso"), rowR("OrigenRecurso"), DBNull.Value)
                                                                RowRecibo("MontoRecursoPropio") = If(rowR.Table.Columns.Contains("MontoRecursoPropio"), rowR("MontoRecursoPropio"), DBNull.Value)
                                                                RowRecibo("TipoNomina") = If(rowR.Table.Columns.Contains("TipoNomina"), rowR("TipoNomina"), DBNull.Value)
                                                                RowRecibo("PeriodicidadPago") = If(rowR.Table.Columns.Contains("PeriodicidadPago"), rowR("PeriodicidadPago"), DBNull.Value)
                                                                RowRecibo("PeriodicidadPagoToString") = If(rowR.Table.Columns.Contains("PeriodicidadPagoToString"), rowR("PeriodicidadPagoToString"), DBNull.Value)
                                                                RowRecibo("NoCertificado") = If(rowR.Table.Columns.Contains("NoCertificado"), rowR("NoCertificado"), DBNull.Value)
                                                                RowRecibo("Total") = If(rowR.Table.Columns.Contains("Total"), rowR("Total"), DBNull.Value)
                                                                RowRecibo("EmisorRfc") = If(rowR.Table.Columns.Contains("EmisorRfc"), rowR("EmisorRfc"), DBNull.Value)
                                                                RowRecibo("EmisorNombre") = If(rowR.Table.Columns.Contains("EmisorNombre"), rowR("EmisorNombre"), DBNull.Value)
                                                                RowRecibo("TotalDeducciones") = If(rowR.Table.Columns.Contains("TotalDeducciones"), rowR("TotalDeducciones"), DBNull.Value)
                                                                RowRecibo("TotalGravado") = If(rowR.Table.Columns.Contains("TotalGravado"), rowR("TotalGravado"), DBNull.Value)
                                                                RowRecibo("TotalExcento") = If(rowR.Table.Columns.Contains("TotalExcento"), rowR("TotalExcento"), DBNull.Value)
                                                                RowRecibo("TotalImpRetenidos") = If(rowR.Table.Columns.Contains("TotalImpRetenidos"), rowR("TotalImpRetenidos"), DBNull.Value)
                                                                RowRecibo("EmisorRegistroPatronal") = If(rowR.Table.Columns.Contains("EmisorRegistroPatronal"), rowR("EmisorRegistroPatronal"), DBNull.Value)
                                                                'Fin Nomina
                                                                dtReciboSchema.Rows.Add(RowRecibo)
                                                                'Nomina 12
                                                                BookGuardataDAL.IdRecibo += 1
                                                                'Fin Nomina 12
                                                            Next

                                                            'Reciobos por cabecero de Nomina 1.2
                                                            If IndexRecibo > 0 Then

                                                                ' For the second and later receipts, a row from
                                                                ' AddGenericRowG based on the maestra row at
                                                                ' IdMaestra - 1 is appended. IdMaestra is then
                                                                ' raised so IdMaestra - 1 points at the new row,
                                                                ' which the updates below rewrite.
                                                                BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = BookGuardataDAL.BookName).DataContent.Rows.Add(BookGuardataDAL.AddGenericRowG(BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = BookGuardataDAL.BookName).DataContent, BookGuardataDAL.IdMaestra - 1))
                                                                BookGuardataDAL.IdMaestra += 1
                                                                BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = "gComprobante").DataContent.Rows.Add(BookGuardataDAL.AddGenericRowG(BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = "gComprobante").DataContent, BookGuardataDAL.IdComprobante - 1))
                                                                ' Copies every detail row of the previous
                                                                ' comprobante (idComprobante = IdComprobante - 1)
                                                                ' column by column and re-keys each copy to
                                                                ' IdComprobante, the index the cloned comprobante is
                                                                ' about to get.
                                                                For Each rowDetalle As DataRow In BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = "gComprobanteDetalle").DataContent.Select(String.Format("idComprobante={0}", BookGuardataDAL.IdComprobante - 1))
                                                                    Dim rowGCDetalle As DataRow = BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = "gComprobanteDetalle").DataContent.NewRow
                                                                    For Each colDetalle As DataColumn In BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = "gComprobanteDetalle").DataContent.Columns
                                                                        rowGCDetalle(colDetalle.ColumnName) = rowDetalle(colDetalle.ColumnName)
                                                                    Next
                                                                    BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = "gComprobanteDetalle").DataContent.Rows.Add(rowGCDetalle)
                                                                    BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = "gComprobanteDetalle").DataContent.Rows(BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = "gComprobanteDetalle").DataContent.Rows.Count - 1).BeginEdit()
                                                                    BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = "gComprobanteDetalle").DataContent.Rows(BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = "gComprobanteDetalle").DataContent.Rows.Count - 1)("idComprobante") = BookGuardataDAL.IdComprobante
                                                                    BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = "gComprobanteDetalle").DataContent.Rows(BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = "gComprobanteDetalle").DataContent.Rows.Count - 1).EndEdit()
                                                                Next
                                                                ' After the increment, IdComprobante - 1 is the
                                                                ' cloned comprobante row. It is linked to the new
                                                                ' maestra row and given the suffixed UUID, for
                                                                ' example "ABC_1" for IndexRecibo 1.
                                                                BookGuardataDAL.IdComprobante += 1
                                                                BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = "gComprobante").DataContent.Rows(BookGuardataDAL.IdComprobante - 1).BeginEdit()
                                                                BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = "gComprobante").DataContent.Rows(BookGuardataDAL.IdComprobante - 1)("idMaestra") = BookGuardataDAL.IdMaestra - 1
                                                                BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = "gComprobante").DataContent.Rows(BookGuardataDAL.IdComprobante - 1)("uuID") = String.Format("{0}_{1}", gmaestraObj.uuid, IndexRecibo.ToString)
                                                                BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = "gComprobante").DataContent.Rows(BookGuardataDAL.IdComprobante - 1).EndEdit()
                                                            End If

                                                            ' Rewrites the latest maestra row, either the
                                                            ' original or the clone, with this receipt's UUID,
                                                            ' first concept description, payment date and Metodo
                                                            ' value.
                                                            BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = BookGuardataDAL.BookName).DataContent.Rows(BookGuardataDAL.IdMaestra - 1).BeginEdit()
                                                            BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = BookGuardataDAL.BookName).DataContent.Rows(BookGuardataDAL.IdMaestra - 1)("UUID") = uuid_r
                                                            BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = BookGuardataDAL.BookName).DataContent.Rows(BookGuardataDAL.IdMaestra - 1)("cfd") = cfd.Conceptos(0).descripcion
                                                            BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = BookGuardataDAL.BookName).DataContent.Rows(BookGuardataDAL.IdMaestra - 1)("FechaUltimoPago") = FechaPago
                                                            BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = BookGuardataDAL.BookName).DataContent.Rows(BookGuardataDAL.IdMaestra - 1)("Metodo") = version_
                                                            If IndexRecibo > 0 Then
                                                                ' DataRow lookups by name ignore case when no two
                                                                ' columns differ only in case, so this "uuID" write
                                                                ' can overwrite the "UUID" value set just above with
                                                                ' the suffixed form.
                                                                BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = BookGuardataDAL.BookName).DataContent.Rows(BookGuardataDAL.IdMaestra - 1)("uuID") = String.Format("{0}_{1}", gmaestraObj.uuid, IndexRecibo.ToString)
                                                            End If
                                                            BookGuardataDAL.BooksList.Find(Function(x) x.KeyName = BookGuardataDAL.BookName).DataContent.Rows(BookGuardataDAL.IdMaestra - 1).EndEdit()
                                                            IndexRecibo += 1
                                                        Next


                                                    End If

                                                End If

                                                ' Stores the unsuffixed UUID captured before any
                                                ' payment suffixing. The list is never cleared, so
                                                ' once one file gets here every later batch also
                                                ' calls InsertBooksG.
                                                UUIDsModificar.Add(UUID)
                                                Dim AdditionalComponentsBAL As New CLS_AdditionalComponentsBAL

                                                Try
                                                    ' Failures in the additional books are swallowed, so
                                                    ' a bad complement does not make the file count as
                                                    ' an error.
                                                    AdditionalComponentsBAL.FillAdditionalBooks(gmaestraObj.Origen, nombreArchivo,
                                                                                rhDatasetOut,
                                                                                comercioExteriorDatasetOut,
                                                                                ineDatasetOut,
                                                                                fideicomisoDatasetOut,
                                                                                pfacreedoDatasetOut,
                                                                                pfintegranteDatasetOut)
                                                Catch exCFDI As Exception

                                                End Try

                                                ' Appends one File element per imported file to the
                                                ' class-level XMLImportados string, which this
                                                ' method also returns.
                                                If String.IsNullOrEmpty(XMLImportados) Then
                                                    XMLImportados += String.Format("<File path='{0}'/>", XmlFileInfo(10))
                                                Else
                                                    XMLImportados += String.Format("<File path='{0}' />", XmlFileInfo(10))
                                                End If

                                            End If
                                        Catch ex As Exception

                                            ' The message is cut to 100 characters with "..." and
                                            ' passed through sqlEscape. The substring checks in
                                            ' the Finally match only when their text survives this
                                            ' step; the "already registered" text is short enough
                                            ' to do so.
                                            ErrorMessg = LORVAVEX.PROCNASA.Funciones.sqlEscape(LORVAVEX.PROCNASA.Funciones.StringLimit(ex.Message, 100, "..."))
                                            ' XmlFileInfo is Nothing when GetXmlFileInfo never
                                            ' returned a row. A fresh dtReturn row with the path
                                            ' in column 10 and 2 in column 5 gives the Finally
                                            ' something to report.
                                            If XmlFileInfo Is Nothing Then
                                                XmlFileInfo = dtReturn.NewRow()
                                                XmlFileInfo(10) = row("archivo")
                                                XmlFileInfo(5) = 2
                                            End If
                                            XmlFileInfo(1) = ErrorMessg
                                        End Try
                                    Finally
                                        ' The log status defaults to "Error" and becomes
                                        ' "Importado" only when no message was caught.
                                        bitacoraDetailObj.Status = "Error"
                                        If String.IsNullOrEmpty(ErrorMessg) Then
                                            XmlFileInfo(1) = "El XML fue importado correctamente!"
                                            bitacoraDetailObj.Status = "Importado"
                                            ListXMLImport.Add(XmlFileInfo(10))
                                        Else
                                            ' Failures whose message contains
                                            ' cImportacionErrorMSGError are also listed in
                                            ' XLMErrorImport, using the same File element format
                                            ' as XMLImportados.
                                            If ErrorMessg.Contains(cImportacionErrorMSGError) Then
                                                If String.IsNullOrEmpty(XLMErrorImport) Then
                                                    XLMErrorImport += String.Format("<File path='{0}'/>", XmlFileInfo(10))
                                                Else
                                                    XLMErrorImport += String.Format("<File path='{0}' />", XmlFileInfo(10))
                                                End If
                                            End If

                                            ' Files rejected as already registered still go into
                                            ' XMLImportados, even though they also count as errors
                                            ' in ListXMLError and the log.
                                            If ErrorMessg.Contains("El comprobante ya se encuentra registrado.") Then
                                                If String.IsNullOrEmpty(XMLImportados) Then
                                                    XMLImportados += String.Format("<File path='{0}'/>", XmlFileInfo(10))
                                                Else
                                                    XMLImportados += String.Format("<File path='{0}' />", XmlFileInfo(10))
                                                End If
                                            End If

                                            ListXMLError.Add(XmlFileInfo(10))

                                            BitacoraInfo.NumError += 1
                                        End If
                                        bitacoraDetailObj.Mensaje = XmlFileInfo(1)
                                        BitacoraDetails.Add(bitacoraDetailObj)

                                        'Guardado de Pago
                                        If Not IsDBNull(XmlFileInfo(17)) AndAlso Not String.IsNullOrEmpty(CStr(XmlFileInfo(17))) Then
                                            ' Runs only when column 17 holds text, using columns
                                            ' 17 and 16 as the arguments. The six AutoImport flags
                                            ' are passed as an unnamed list, so only their order
                                            ' tells them apart. A failure replaces the message
                                            ' with the full exception text and marks the detail as
                                            ' "Error".
                                            Try
                                                Dim ativarImportClient As New List(Of Boolean)
                                                ativarImportClient.Add(ConfigInfo.AutoImportClient)
                                                ativarImportClient.Add(ConfigInfo.AutoImportSupplier)
                                                ativarImportClient.Add(ConfigInfo.AutoImportTrabajador)
                                                ativarImportClient.Add(ConfigInfo.AutoImportProducts)
                                                ativarImportClient.Add(ConfigInfo.AutoImportSupplierProducts)
                                                ativarImportClient.Add(ConfigInfo.AutoImportTrabajadorProducts)
                                                Dim AdditionalComponentsBAL As New CLS_AdditionalComponentsBAL
                                                AdditionalComponentsBAL.FillAdditionalBooks(CStr(XmlFileInfo(17)), CStr(XmlFileInfo(16)), ativarImportClient)
                                            Catch ex As Exception
                                                XmlFileInfo(1) = ex.ToString
                                                bitacoraDetailObj.Status = "Error"
                                                bitacoraDetailObj.Mensaje = XmlFileInfo(1)
                                            End Try
                                        End If

                                        Try
                                            ' Attempts to delete the file named by column 16 for
                                            ' every processed row. Any exception is ignored, so a
                                            ' bad path does not stop the batch.
                                            IO.File.Delete(CStr(XmlFileInfo(16)))
                                        Catch ex As Exception

                                        End Try

                                        ' With ShowAll the event index is the 0-based position of
                                        ' the row in this call, so the third processed file sends
                                        ' 2. Without ShowAll every event sends 0. Column 5 goes as
                                        ' StrValue and the message as MssgGral.
                                        If ShowAll Then
                                            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "XML_RESULT", .IntValue = countImportados - 1, .StrValue = CStr(XmlFileInfo(5)), .MssgGral = CStr(XmlFileInfo(1))})
                                        Else
                                            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "XML_RESULT", .IntValue = 0, .StrValue = CStr(XmlFileInfo(5)), .MssgGral = CStr(XmlFileInfo(1))})
                                        End If
                                    End Try
                                    ' Counts failed rows as well, so after each batch the counter
                                    ' minus one equals all dtErro rows processed so far.
                                    countImportados += 1

                                Next

                                ' The batch's books are written only if some file in this call
                                ' reached the build stage. InsertBooksG returns error text, and
                                ' any non-empty result aborts the whole import through the outer
                                ' Catch.
                                Dim Result As String = If(UUIDsModificar.Count > 0, BookGuardataDAL.InsertBooksG, String.Empty)

                                If String.IsNullOrEmpty(Result) Then
                                    ' When ValidarEstatusSAT is on, UpdateStatusSAT runs once for
                                    ' each row of dtMaestraSchema after the insert.
                                    If ConfigInfo.ValidarEstatusSAT = True Then
                                        For Each dtrow As DataRow In dtMaestraSchema.Rows
                                            UpdateStatusSAT(dtrow)
                                        Next
                                    End If
                                Else
                                    Throw New Exception(Result)
                                End If
                                ' The pass is complete when the processed rows equal the usable
                                ' files. For example, 2500 files with 30 skipped leave 2470 rows,
                                ' countImportados ends at 2471, and 2500 - 30 = 2471 - 1 sets the
                                ' flag. The Do loop only tests it after the For over batches
                                ' finishes.
                                If DicFiles.Count - ContErrores = countImportados - 1 Then
                                    MoverXMLTodos = True
                                End If

                            Next
                        Loop
                    End If
                    If ListaMoverMasivo.Count > 0 Then
                        ' Joining with "," and wrapping the result in single quotes turns ["A",
                        ' "B"] into the string "'A,B'", which is passed to UpdateStatus_UUIDs as
                        ' is.
                        strListaImportadosMasivos = String.Join(",", ListaMoverMasivo)
                        BookGuardata.UpdateStatus_UUIDs("'" & strListaImportadosMasivos & "'")
                    End If
                    MssgResult = XMLImportados
                End If

            Catch ex As Exception
                ' Only the message of the original exception is kept in the new one.
                Throw New Exception(String.Format("ImportXml import error: {0}", ex.Message))
            Finally
                If BitacoraInfo IsNot Nothing Then
                    BitacoraInfo.details = BitacoraDetails
                    If BitacoraDetails IsNot Nothing AndAlso BitacoraDetails.Count > 0 Then
                        'Numero de errores
                        BitacoraInfo.NumError = BitacoraInfo.NumBuscados - BitacoraDetails.FindAll(Function(x) x.Status <> "Error").Count

                        'Numero de Registros Imporatados
                        BitacoraInfo.NumImportados = BitacoraInfo.NumBuscados - BitacoraInfo.NumError
                    End If
                    BitacoraInfo.FechaTerminacion = Date.Now
                    ' The log is saved only when GuardarBitacora is True, but FechaTerminacion and
                    ' the counts are updated either way.
                    If GuardarBitacora = True Then
                        Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "XMLBUSY", .MssgGral = "Presentando resultados...", .MssgDet = "Guardando bitácora"})
                        Dim bitacoraBAL As New CLS_BitacoraMultiempresa_BAL
                        bitacoraBAL.Save(BitacoraInfo)
                    End If
                End If
            End Try
            Return MssgResult
        End Function
#End Region


#End Region


    End Class
End Namespace

' Records payment-complement (pagos) CFDI receipts in the Guardata store. For a given UUID it
' either refreshes the record that already exists or builds new master (gMaestra), comprobante and
' receipt rows. Save_Pago and Save_Pago_Guardata work inside a CLS_SqlCommandWithTransaction and
' commit before writing a bitácora log entry. On any exception they roll back, log the error text
' and return 0 rather than rethrowing. FillgMaestraObject turns a CLS_ComprobanteInfo into the
' master record, reading payroll and payment details from the XML through files on disk, and
' FillBitacoraObject builds the log entry from that record. GetComprobanteInfo and
' UpdateComprobanteTable read and flag the source comprobante in the system database, choosing the
' call by Origen.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows.Forms
Imports Ionic.Zip
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.Data
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Modules
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA

Namespace BusinessLayer

    Partial Public Class CLS_IoXMLBAL

        Partial Public Class CLS_Interface2GuardataCore

            Private _Bk_data As CLS_BookDataset

#Region "Pagos"

            ''' <summary>
            ''' Returns 1 only when a new payment record is stored. It returns 0 when UUID is null
            ''' or empty, when the UUID is already registered, or when any step throws. The receipt
            ''' XML is fetched from the pagos reception data by Num_Doc and UUID before the
            ''' existence check, so a missing row fails that fetch and ends in the catch.
            ''' </summary>
            Public Function Save_Pago(ByVal Origen As String, ByVal GuardataonnectionString As String, ByVal Num_Doc As String, ByVal UUID As String) As Integer
                Dim Value As Integer = 0
                Dim cComp As CLS_ComprobanteInfo = Nothing
                Dim Transaction As New DataAccess.CLS_SqlCommandWithTransaction(GuardataonnectionString)
                Dim GuardataBitacoraBal = New CLS_BitacoraBAL() With {.ConnectionString = GuardataonnectionString}
                Dim GuardataBitacoraInfo As New CLS_BitacoraInfo
                Try
                    Dim comprobanteBAL As New CLS_gComprobanteBAL ' Para guardar el comprobante en la tabla gComprobante
                    Dim comprobanteDeducibleInfo As New CLS_gComprobanteInfo 'utiliza CLS_gComprobanteInfo
                    Dim RecibosBAL As New CLS_ReciboBAL
                    cComp = New CLS_ComprobanteInfo
                    Dim XMLDoc As String
                    Dim RecepcionPagosBal As New Complementos.CLS_RecepcionPagosBAL
                    Dim comp_pagos As New CLS_ComplementosPagosBAL
                    Dim gMaestraBAL As New CLS_gMaestraBAL
                    GuardataBitacoraInfo = New CLS_BitacoraInfo
                    Transaction = New DataAccess.CLS_SqlCommandWithTransaction(GuardataonnectionString)

                    'si tiene Id es porque se trata de un complemento de pago que se esta timbrando
                    'desde Guardata
                    If Not String.IsNullOrEmpty(UUID) Then
                        'Obtiene el recibo por Uuid
                        XMLDoc = CStr(CType(RecepcionPagosBal.GetCFDXMLByPagos(Num_Doc, UUID), DataRow).Item("cfdi_xml"))
                        ' A True result means the UUID is already known. The existing gMaestra row
                        ' is read through the transaction and the source comprobante is re-flagged
                        ' as being in Guardata. Nothing new is inserted and Value stays 0.
                        If comp_pagos.GetCompPagoByOperationID(UUID, GuardataonnectionString) Then
                            Dim gMaestraInfo As CLS_gMaestraInfo = gMaestraBAL.GetEntityObjectsByUUID(UUID, Transaction)
                            cComp = GetComprobanteInfo(Origen, UUID)
                            UpdateComprobanteTable(cComp, Origen, Transaction)
                            GuardataBitacoraInfo = FillBitacoraObject(gMaestraInfo)
                            GuardataBitacoraInfo.Message = "El comprobante ya existe."
                            ' The commit comes before the bitácora save, so the log write is not
                            ' part of the transaction's work.
                            Transaction.CommitTransaction()
                            GuardataBitacoraBal.Save(GuardataBitacoraInfo)
                        Else
                            cComp = GetComprobanteInfo(Origen, UUID)
                            UpdateComprobanteTable(cComp, Origen, Transaction)
                            ' FillgMaestraObject throws for a billing date before 2009 or when no
                            ' Sin Clasificar grouping exists. Either way the catch rolls back the
                            ' work already done on Transaction, including the
                            ' UpdateComprobanteTable write.
                            Dim gMaestraInfo As CLS_gMaestraInfo = FillgMaestraObject(cComp, Origen, GuardataonnectionString)
                            ' Save returns the new row ID, which is stored back on gMaestraInfo.
                            ' The bitácora entry, the gComprobante row and the receipt all
                            ' reference that ID.
                            gMaestraInfo.ID = gMaestraBAL.Save(gMaestraInfo, Nothing, Transaction)
                            GuardataBitacoraInfo = FillBitacoraObject(gMaestraInfo)
                            ' pASANDO EL XMLDOC AL DIRECTORIO QUE CONTIENE LA APLICACIÓN
                            Dim xmlTemp As New Xml.XmlDocument
                            xmlTemp.LoadXml(gMaestraInfo.XML)
                            ' The XML goes to a fixed file name in the application folder, so
                            ' every call from the same install writes and reads the same
                            ' temppago.xml.
                            xmlTemp.Save(Path.Combine(Application.StartupPath, "temppago.xml"))

                            ' This one-row table with a FullFileName column exists only to hand
                            ' CreategComprobanteObject a DataRow that points at the file just
                            ' saved.
                            Dim dtable = New DataTable()
                            dtable.Columns.Add("FullFileName")

                            Dim NewRow As DataRow = dtable.NewRow
                            NewRow.Item("FullFileName") = Path.Combine(Application.StartupPath, "temppago.xml")
                            dtable.Rows.Add(NewRow)
                            ' The row is built as a ComprobanteRecibo linked to the new gMaestra
                            ' ID, with an empty final argument, and then saved on the same
                            ' transaction.
                            comprobanteDeducibleInfo = CreategComprobanteObject(NewRow, gMaestraInfo.ID, gConstantes.TipoComprobante.ComprobanteRecibo, String.Empty)

                            comprobanteBAL.Save(comprobanteDeducibleInfo, Transaction)
                            GuardataBitacoraInfo = FillBitacoraObject(gMaestraInfo)
                            GuardataBitacoraInfo.Message = "El comprobante se ha guardado correctamente."
                            ' This uses the connection string rather than Transaction. It runs
                            ' before the commit, so if it throws, the catch's rollback undoes the
                            ' gMaestra and gComprobante rows and the method returns 0.
                            RecibosBAL.Save3_3Pagos(XMLDoc, gMaestraInfo.ID, GuardataonnectionString, False)
                            Transaction.CommitTransaction()
                            GuardataBitacoraBal.Save(GuardataBitacoraInfo)
                            ' Only this path sets 1, and only after both the commit and the log
                            ' save have completed without throwing.
                            Value = 1
                        End If
                    End If
                Catch ex As Exception
                    ' Rolling back first undoes any gMaestra, gComprobante or comprobante-flag
                    ' writes made on Transaction before the failure.
                    Transaction.RollBackTransaction()

                    ' An empty Evento means the failure happened before FillBitacoraObject ran,
                    ' because that method always sets Evento. In that case generic fields are
                    ' filled with IdgMaestra 0. Otherwise the entry built from gMaestraInfo keeps
                    ' its values and only Message changes below.
                    If GuardataBitacoraInfo Is Nothing OrElse String.IsNullOrEmpty(GuardataBitacoraInfo.Evento) Then
                        GuardataBitacoraInfo.Evento = "Error al realizar el proceso de timbrado."
                        GuardataBitacoraInfo.FechaDeEvento = Now.Date
                        GuardataBitacoraInfo.FechaImportacion = Now.Date
                        ' cComp is assigned a new object at the start of the Try. FolioSeries can
                        ' therefore be empty when the failure came before GetComprobanteInfo.
                        If cComp IsNot Nothing Then GuardataBitacoraInfo.FileName = cComp.FolioSeries
                        GuardataBitacoraInfo.IdgMaestra = 0
                        GuardataBitacoraInfo.Origen = Origen
                        GuardataBitacoraInfo.Usuario = [GLOBAL].gUsuario.Login
                        GuardataBitacoraInfo.XML = "XML Generado."
                    End If
                    ' The logged message is always the exception text, replacing any success text
                    ' set earlier.
                    GuardataBitacoraInfo.Message = ex.Message
                    ' A failure while logging the error is swallowed, so the method still returns
                    ' 0 instead of throwing.
                    Try
                        GuardataBitacoraBal.Save(GuardataBitacoraInfo)
                    Catch
                    End Try
                Finally
                    ' Dispose runs on every path, after commit, after rollback, or when UUID is
                    ' empty and no work was done.
                    If Transaction IsNot Nothing Then Transaction.Dispose()
                End Try

                Return Value
            End Function

            ''' <summary>
            ''' Variant for a receipt whose XML the caller already holds. A record counts as
            ''' existing only when both the operation-ID check and the UUID lookup of comprobantes
            ''' find it. Otherwise Num_Doc must parse as an Int32, because it is passed as the
            ''' gMaestra ID to Save3_3Pagos. A non-numeric value throws FormatException, which is
            ''' logged, and the method returns 0. No gMaestra or gComprobante row is created on this
            ''' path.
            ''' </summary>
            Public Function Save_Pago_Guardata(ByVal Origen As String, ByVal GuardataonnectionString As String, ByVal Num_Doc As String, ByVal UUID As String, ByVal XML As String) As Integer
                Dim Value As Integer = 0
                Dim cComp As CLS_ComprobanteInfo = Nothing
                Dim Transaction As New DataAccess.CLS_SqlCommandWithTransaction(GuardataonnectionString)
                Dim GuardataBitacoraBal = New CLS_BitacoraBAL() With {.ConnectionString = GuardataonnectionString}
                Dim GuardataBitacoraInfo As New CLS_BitacoraInfo
                Try
                    Dim comprobanteBAL As New CLS_gComprobanteBAL
                    Dim comprobanteDeducibleInfo As New CLS_gComprobanteInfo
                    Dim RecibosBAL As New CLS_ReciboBAL
                    cComp = New CLS_ComprobanteInfo
                    Dim RecepcionPagosBal As New Complementos.CLS_RecepcionPagosBAL
                    Dim comp_pagos As New CLS_ComplementosPagosBAL
                    Dim gMaestraBAL As New CLS_gMaestraBAL
                    GuardataBitacoraInfo = New CLS_BitacoraInfo
                    Transaction = New DataAccess.CLS_SqlCommandWithTransaction(GuardataonnectionString)

                    'si tiene Id es porque se trata de un complemento de pago que se esta timbrando
                    'desde Guardata
                    If Not String.IsNullOrEmpty(UUID) Then
                        'si no existe el documento, entonces se agrega
                        If comp_pagos.GetCompPagoByOperationID(UUID, GuardataonnectionString) AndAlso comp_pagos.GetComprobantesByUUID(UUID, GuardataonnectionString).Rows.Count > 0 Then
                            ' Same handling as in Save_Pago: the source comprobante is re-flagged,
                            ' "already exists" is logged, and Value stays 0.
                            Dim gMaestraInfo As CLS_gMaestraInfo = gMaestraBAL.GetEntityObjectsByUUID(UUID, Transaction)
                            cComp = GetComprobanteInfo(Origen, UUID)
                            UpdateComprobanteTable(cComp, Origen, Transaction)
                            GuardataBitacoraInfo = FillBitacoraObject(gMaestraInfo)
                            GuardataBitacoraInfo.Message = "El comprobante ya existe."
                            Transaction.CommitTransaction()
                            GuardataBitacoraBal.Save(GuardataBitacoraInfo)
                        Else
                            ' The transaction is committed before Save3_3Pagos runs. The receipt
                            ' save therefore goes through the connection string alone and is not
                            ' covered by the transaction.
                            Transaction.CommitTransaction()
                            RecibosBAL.Save3_3Pagos(XML, Convert.ToInt32(Num_Doc), GuardataonnectionString, False)
                            Value = 1
                        End If


                    End If
                Catch ex As Exception
                    Transaction.RollBackTransaction()

                    ' Nothing on the new-record path fills the bitácora entry. A failure there
                    ' always takes these generic defaults, with FileName taken from an empty
                    ' cComp.
                    If GuardataBitacoraInfo Is Nothing OrElse String.IsNullOrEmpty(GuardataBitacoraInfo.Evento) Then
                        GuardataBitacoraInfo.Evento = "Error al realizar el proceso de timbrado."
                        GuardataBitacoraInfo.FechaDeEvento = Now.Date
                        GuardataBitacoraInfo.FechaImportacion = Now.Date
                        If cComp IsNot Nothing Then GuardataBitacoraInfo.FileName = cComp.FolioSeries
                        GuardataBitacoraInfo.IdgMaestra = 0
                        GuardataBitacoraInfo.Origen = Origen
                        GuardataBitacoraInfo.Usuario = [GLOBAL].gUsuario.Login
                        GuardataBitacoraInfo.XML = "XML Generado."
                    End If
                    GuardataBitacoraInfo.Message = ex.Message
                    Try
                        GuardataBitacoraBal.Save(GuardataBitacoraInfo)
                    Catch
                    End Try
                Finally
                    If Transaction IsNot Nothing Then Transaction.Dispose()
                End Try

                Return Value
            End Function

#End Region

            ''' <summary>
            ''' Builds the log entry from a master record. FileName is "Serie-Folio"; for example,
            ''' Serie "A" and Folio "15" give "A-15". FullFileName gets a label for the three
            ''' Guardata origins and stays unset for any other. Evento is always the error text,
            ''' even on success, and callers replace only Message. This is why the catch blocks
            ''' treat a non-empty Evento as "already filled".
            ''' </summary>
            Public Function FillBitacoraObject(gMaestraInfo As CLS_gMaestraInfo) As CLS_BitacoraInfo
                Dim oCLS_BitacoraInfo As New CLS_BitacoraInfo
                With oCLS_BitacoraInfo
                    .FechaImportacion = Now.Date
                    .FechaDeEvento = Now.Date
                    .FileName = String.Format("{0}-{1}", gMaestraInfo.Serie, gMaestraInfo.Folio)
                    .IdgMaestra = gMaestraInfo.ID
                    .Message = "El comprobante se ha guardado correctamente."
                    .Origen = gMaestraInfo.Origen
                    .Usuario = [GLOBAL].gUsuario.Login
                    .XML = gMaestraInfo.XML
                    Select Case .Origen
                        Case gConstantes.Origen.GuardataDevoluciones
                            .FullFileName = "Devoluciones"
                        Case gConstantes.Origen.GuardataConta
                            .FullFileName = "Conta"
                        Case gConstantes.Origen.GuardataTimbrar
                            .FullFileName = "Timbrado"
                    End Select
                    .Evento = "Error al realizar el proceso de timbrado."
                    ' Replaces the date-only value set above with the current date and time, so
                    ' FechaDeEvento keeps the time of day while FechaImportacion does not.
                    .FechaDeEvento = Now
                End With

                Return oCLS_BitacoraInfo
            End Function


            ''' <summary>
            ''' Maps a CLS_ComprobanteInfo onto a new CLS_gMaestraInfo. It pulls general
            ''' configuration, Conta payroll data and pagos fields from the XML, then attaches the
            ''' Sin Clasificar grouping for the record's origin and type. Any failure propagates to
            ''' the caller, which rolls back.
            ''' </summary>
            Public Function FillgMaestraObject(ByVal ComprobanteInfo As CLS_ComprobanteInfo, ByVal Origen As String, ByVal GuardataonnectionString As String) As CLS_gMaestraInfo
                Try
                    Dim gMaestraObject As New CLS_gMaestraInfo
                    Dim Bal As New CLS_IoXMLBAL
                    Dim TipoComprobanteBAL As New CLS_TipoComprobanteBAL
                    Dim agrupBal As New CLS_AgrupacionesBAL With {
                        .ConnectionString = GuardataonnectionString
                    }
                    Dim gc As CLS_GeneralConfigInfo = New CLS_GeneralConfigBAL() With {.ConnectionString = GuardataonnectionString}.GetGeneralConfig
                    Dim fechafact As Date = Nothing
                    ' Only the exact, case-sensitive text "Facturación" in the configuration
                    ' selects FechaTimbrado; any other value uses InvoiceDate. The chosen date
                    ' drives Mes, Año and the range check below.
                    If String.Compare(gc.TipoFecha, "Facturación") = 0 Then
                        fechafact = ComprobanteInfo.FechaTimbrado
                    Else
                        fechafact = ComprobanteInfo.InvoiceDate
                    End If
                    ' Dates before 2009 are rejected. This includes an unset date, whose year is
                    ' 1.
                    If (fechafact.Year < 2009) Then
                        Throw New Exception(String.Format("El {0} no puede ser {1} en el comprobante no valido con folio: {2}{3}. Revise y tome las acciones correspondientes para que se pueda guardar en Guardata.", gc.TipoFecha, fechafact, ComprobanteInfo.FolioNumber, " está fuera de rango de fecha"))
                    End If
                    ' Informacion and IsValid depend on the origin. An origin outside these three
                    ' cases leaves both at their defaults.
                    Select Case Origen
                        Case gConstantes.Origen.GuardataDevoluciones
                            gMaestraObject.Informacion = "El archivo es valido."
                            gMaestraObject.IsValid = True
                        Case gConstantes.Origen.GuardataTimbrar
                            gMaestraObject.IsValid = ComprobanteInfo.IsValid
                            If ComprobanteInfo.IsValid Then
                                gMaestraObject.Informacion = "El comprobante ha sido validado y timbrado correctamente."
                            Else
                                gMaestraObject.Informacion = "El comprobante no es válido. No fue posible timbrarlo."
                            End If

                        Case gConstantes.Origen.GuardataConta
                            gMaestraObject.Informacion = "El comprobante ha sido validado y timbrado correctamente."
                            gMaestraObject.IsValid = True
                    End Select
                    gMaestraObject.VersionCFDI = ComprobanteInfo.Version
                    gMaestraObject.FechaFacturacion = ComprobanteInfo.InvoiceDate
                    gMaestraObject.FechaTimbrado = ComprobanteInfo.FechaTimbrado
                    gMaestraObject.Origen = Origen
                    gMaestraObject.uuid = ComprobanteInfo.UUID
                    gMaestraObject.Serie = ComprobanteInfo.FolioSeries
                    gMaestraObject.Folio = ComprobanteInfo.FolioNumber
                    gMaestraObject.RFCEmisor = ComprobanteInfo.EmisorRFC
                    gMaestraObject.RFCReceptor = ComprobanteInfo.ReceptorRfc
                    gMaestraObject.RazonSocialEmisor = ComprobanteInfo.EmisorName
                    gMaestraObject.RazonSocialReceptor = ComprobanteInfo.ReceptorName
                    ' When Paridad is above 1, amounts are divided by it; for example, Total 2000
                    ' with Paridad 20 is stored as 100. A Paridad of 1 or less, including 0,
                    ' copies the amounts unchanged and avoids dividing by zero.
                    If ComprobanteInfo.Paridad > 1 Then
                        gMaestraObject.Total = Convert.ToDouble(ComprobanteInfo.Total / ComprobanteInfo.Paridad)
                        gMaestraObject.Subtotal = Convert.ToDouble(ComprobanteInfo.SubTotal / ComprobanteInfo.Paridad)
                        gMaestraObject.Iva = Convert.ToDouble(ComprobanteInfo.Iva / ComprobanteInfo.Paridad)
                    Else
                        gMaestraObject.Total = Convert.ToDouble(ComprobanteInfo.Total)
                        gMaestraObject.Subtotal = Convert.ToDouble(ComprobanteInfo.SubTotal)
                        gMaestraObject.Iva = Convert.ToDouble(ComprobanteInfo.Iva)
                    End If
                    gMaestraObject.XML = ComprobanteInfo.CFDXML
                    gMaestraObject.Mes = Bal.GetMonthName(fechafact)
                    gMaestraObject.Año = fechafact.Year
                    gMaestraObject.Moneda = ComprobanteInfo.Moneda
                    ' TipoDeCambio keeps the raw Paridad, whether or not the amounts above were
                    ' divided.
                    gMaestraObject.TipoDeCambio = Convert.ToDouble(ComprobanteInfo.Paridad)
                    gMaestraObject.Cancelado = ComprobanteInfo.IsCancelled
                    ' A cancelled comprobante overrides the Informacion text chosen by origin.
                    If ComprobanteInfo.IsCancelled Then
                        gMaestraObject.Informacion = "El comprobante está cancelado."
                        gMaestraObject.AcuseCancelado = ComprobanteInfo.AcuseCancelado
                        gMaestraObject.Cancelado = True
                    End If
                    ' Conta records also get receipt data. The XML is written to a file,
                    ' FillReciboObject saves a receipt and its returned string becomes
                    ' ClaveNomina, and the file is read as a DataSet. When the first emisor row's
                    ' rfc_emisor equals the fixed value below, the Recibo12 fill is used;
                    ' otherwise the standard fill is used. Without an emisor table neither fill
                    ' runs.
                    If gMaestraObject.Origen = gConstantes.Origen.GuardataConta Then
                        Dim gMaestraBal As New CLS_gMaestraBAL
                        Dim bal_recibo As New CLS_ReciboBAL
                        Dim path_file As String = gMaestraBal.DownloadXml(gMaestraObject.XML)
                        gMaestraObject.ClaveNomina = FillReciboObject(gMaestraObject.XML, GuardataonnectionString, gMaestraObject.uuid)
                        Dim xds = New DataSet()
                        xds.ReadXml(path_file)
                        If xds IsNot Nothing Then
                            If xds.Tables.Contains("emisor") AndAlso xds.Tables("emisor").Rows.Count > 0 AndAlso xds.Tables("emisor").Columns.Contains("rfc_emisor") Then
                                If xds.Tables("emisor").Rows(0)("rfc_emisor").ToString = "PME490914SD3" Then
                                    bal_recibo.FillgMaestraObjectWithRecibo12(gMaestraObject, path_file)
                                Else
                                    bal_recibo.FillgMaestraObjectWithRecibo(gMaestraObject, path_file)
                                End If
                            End If
                        End If
                        Try
                            ' Errors from this call on the downloaded file are ignored so they
                            ' cannot abort the mapping.
                            File.Decrypt(path_file)
                        Catch
                        End Try
                    End If
                    ' Obteniendo el tipo de comprobante
                    Dim tipoComp As CLS_TipoComprobanteInfo = TipoComprobanteBAL.GetTipoComprobante(ComprobanteInfo.OperationType)
                    ' TipoComprobante is stored in lower case here. The comparison below
                    ' upper-cases it again to match the constant.
                    gMaestraObject.TipoComprobante = tipoComp.TipoCfd.ToString.ToLower
                    ' Primero, se obtiene o crea una agrupacion por sin clasificar.
                    Dim agrupInfo As CLS_AgrupacionesInfo = agrupBal.GetAgrupacionSinClasificar(gMaestraObject.Origen, gMaestraObject.TipoComprobante)

                    ' Payment complements carry their payment data in the XML, which is downloaded
                    ' to a file and read as a DataSet to fill FechaPago, MontoPago and
                    ' FormaDePago.
                    If gMaestraObject.TipoComprobante.ToUpper = gConstantes.TipoComprobante.ComprobantePagos Then
                        Dim gmaestbal = New CLS_gMaestraBAL
                        Dim path_file As String = gmaestbal.DownloadXml(gMaestraObject.XML)
                        Dim bal_comp_pagos = New CLS_ComplementosPagosBAL()
                        Dim xds = New DataSet()
                        xds.ReadXml(path_file)
                        If xds IsNot Nothing Then
                            ' Only the pagos_pago table and its fecha_pago column are checked. The
                            ' amount and payment-form columns are read from the same first row, so
                            ' when several pagos exist only the first one is stored.
                            If xds.Tables.Contains("pagos_pago") AndAlso xds.Tables("pagos_pago").Rows.Count > 0 AndAlso xds.Tables("pagos_pago").Columns.Contains("fecha_pago") Then
                                gMaestraObject.FechaPago = CDate(xds.Tables("pagos_pago").Rows(0)("fecha_pago"))
                                gMaestraObject.MontoPago = CDec(xds.Tables("pagos_pago").Rows(0)("pagos_pago.monto"))
                                gMaestraObject.FormaDePago = CStr(xds.Tables("pagos_pago").Rows(0)("forma_de_pago_p"))
                            End If
                        End If
                    End If

                    ' Si si existe, se asigna Id de agrupacion al comprobante y se guarda.
                    If agrupInfo IsNot Nothing AndAlso agrupInfo.Id <> 0 Then
                        gMaestraObject.AgrupacionId = agrupInfo.Id
                    Else
                        ' si no existe, se genera una excepcion por no obtener ninguna agrupacion
                        Throw New Exception(String.Format("No se encontro ninguna agrupación Sin Clasificar para el origen: {0} y tipo de comprobante: {1}.", gMaestraObject.Origen, gMaestraObject.TipoComprobante))
                    End If
                    Return gMaestraObject
                Catch ex As Exception
                    ' Rethrowing here hands the exception to the caller's catch, which rolls back
                    ' and logs ex.Message.
                    Throw ex
                End Try
            End Function


            ''' <summary>
            ''' Reads the source comprobante from the system database. Timbrar origins use the
            ''' overload that takes "usuariotimbramex", Devoluciones and Conta use the UUID-only
            ''' lookup, and any other origin returns Nothing.
            ''' </summary>
            Public Function GetComprobanteInfo(Origen As String, uuid As String) As CLS_ComprobanteInfo
                Dim Bal As New CLS_ComprobanteBAL With {
                        .ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
                }
                Select Case Origen
                    Case gConstantes.Origen.GuardataDevoluciones
                        Return Bal.GetComprobante(uuid)
                    Case gConstantes.Origen.GuardataTimbrar
                        Return Bal.GetComprobante(uuid, "usuariotimbramex")
                    Case gConstantes.Origen.GuardataConta
                        Return Bal.GetComprobante(uuid)
                End Select
                Return Nothing
            End Function

            ''' <summary>
            ''' Performs the same lookups as the two-argument overload above through the system
            ''' connection string, choosing the call by Origen in the same way.
            ''' </summary>
            Public Function GetComprobanteInfo(Origen As String, uuid As String, Transaction As DataAccess.CLS_SqlCommandWithTransaction) As CLS_ComprobanteInfo
                Dim Bal As New CLS_ComprobanteBAL With {
                        .ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
                }
                Select Case Origen
                    Case gConstantes.Origen.GuardataDevoluciones
                        Return Bal.GetComprobante(uuid)
                    Case gConstantes.Origen.GuardataTimbrar
                        Return Bal.GetComprobante(uuid, "usuariotimbramex")
                    Case gConstantes.Origen.GuardataConta
                        Return Bal.GetComprobante(uuid)
                End Select
                Return Nothing
            End Function

            ''' <summary>
            ''' Marks the comprobante as present in Guardata and saves it through the system
            ''' connection. Devoluciones passes Date.MinValue and Timbrar passes the user name. For
            ''' Conta and any other origin the flag is set only on the in-memory object and nothing
            ''' is saved.
            ''' </summary>
            Public Sub UpdateComprobanteTable(ByVal ComprobanteInfo As CLS_ComprobanteInfo, ByVal Origen As String)
                Dim Bal As New CLS_ComprobanteBAL With {
                        .ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
                }

                ComprobanteInfo.IsInGuardata = True
                Select Case Origen
                    Case gConstantes.Origen.GuardataDevoluciones
                        Bal.Save(ComprobanteInfo, Date.MinValue)
                    Case gConstantes.Origen.GuardataTimbrar
                        Bal.Save(ComprobanteInfo, "usuariotimbramex")
                End Select
            End Sub


            ''' <summary>
            ''' Transactional form used by the save methods. The flag is set first, so it changes on
            ''' the object even for Conta, which saves nothing. The Timbrar branch builds its BAL
            ''' without a connection string and passes only the transaction.
            ''' </summary>
            Public Sub UpdateComprobanteTable(ComprobanteInfo As CLS_ComprobanteInfo, Origen As String, Transaction As DataAccess.CLS_SqlCommandWithTransaction)
                ComprobanteInfo.IsInGuardata = True

                Select Case Origen
                    Case gConstantes.Origen.GuardataDevoluciones
                        Dim Bal As New CLS_ComprobanteBAL With {
                                            .ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
                                        }

                        Bal.Save(ComprobanteInfo, Transaction, Date.MinValue)
                    Case gConstantes.Origen.GuardataTimbrar
                        Dim Bal As New CLS_ComprobanteBAL
                        Bal.Save(ComprobanteInfo, "usuariotimbramex", Transaction)
                End Select
            End Sub


            ''' <summary>
            ''' Saves a receipt from CFDI XML. The XML is written to CFD.xml in the application
            ''' folder and parsed as a cfdv3_2.Comprobante. ReciboBAL.Save then runs with an empty
            ''' Fecha, the file is deleted and Save's string is returned; FillgMaestraObject stores
            ''' that string as ClaveNomina.
            ''' </summary>
            Public Function FillReciboObject(xml As String, GuardataonnectionString As String, UUID As String) As String
                Dim Path As String
                Dim ComprobanteXML As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_2.Comprobante
                Dim Fecha As String
                Try

                    Dim DocHelp As New System.Xml.XmlDocument()
                    DocHelp.LoadXml(xml)
                    ' The local variable Path hides System.IO.Path, which is why the full name is
                    ' used. The result is the startup folder plus "CFD.xml".
                    Path = String.Format("{0}.xml", System.IO.Path.Combine(Application.StartupPath, "CFD"))
                    DocHelp.Save(Path)
                    ComprobanteXML = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_2.Comprobante.LoadFromFile(Path)


                    Dim ReciboBAL As New CLS_ReciboBAL With {
                    .ConnectionString = GuardataonnectionString
                    }
                    Fecha = String.Empty
                    Dim fString = ReciboBAL.Save(Path, ComprobanteXML, Fecha, UUID)
                    Try
                        ' Deletion errors are ignored, so a leftover CFD.xml is simply overwritten
                        ' by the next call.
                        File.Delete(Path)
                    Catch
                        'No se pudo borrar
                    End Try
                    Return fString
                Catch ex As Exception
                    ' Only the message is kept. The new exception carries neither the original
                    ' type nor its stack trace up to FillgMaestraObject and the save methods.
                    Throw New Exception(ex.Message)
                End Try


            End Function
        End Class


    End Class

End Namespace

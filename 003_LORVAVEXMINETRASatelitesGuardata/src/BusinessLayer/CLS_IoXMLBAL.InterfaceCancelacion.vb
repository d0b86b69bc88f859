' Cancels a semicolon-separated list of UUIDs one by one. For each, it loads the voucher for the
' given origin, flags it cancelled, and updates the voucher table. If a master record already
' exists for the UUID, that record is rebuilt and saved under its existing ID. Otherwise a new
' master record and its voucher row are created, and its XML is passed through a temporary file to
' the additional books. Each UUID gets its own transaction and its own log entry, and failures are
' returned in a hashtable keyed by UUID.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.ConfiguracionAplicacion
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_gMaestraBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.IO
Imports DevExpress.XtraEditors
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.ModulosAdicionales.BusinessLayer

Namespace BusinessLayer

    Partial Public Class CLS_IoXMLBAL

        Partial Public Class CLS_Interface2GuardataCore

            Private mBookDataset As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset
            ''' <summary>
            ''' Counter is passed ByRef and grows only for UUIDs that had no existing master record.
            ''' The returned hashtable maps each failed UUID to its error message.
            ''' </summary>
            Public Function StartCancelacion(ListUUID As String, ConnectionString As String, splashScreenManager As DevExpress.XtraSplashScreen.SplashScreenManager, Origen As String, ByRef Counter As Integer) As Hashtable
                Try
                    Dim HashMensajes As New Hashtable

                    ' An empty list or a trailing semicolon yields an empty UUID entry, which is
                    ' still looked up and recorded as a failure.
                    Dim UUID() As String = ListUUID.Split(";"c)
                    Dim oGMBAL As New CLS_gMaestraBAL
                    Dim XMLBitacora As New CLS_BitacoraBAL
                    Dim oBitacora As New EntityObjects.CLS_BitacoraInfo
                    Dim ogComprobanteBAL As New CLS_gComprobanteBAL
                    Dim ogComprobanteInfo As New EntityObjects.CLS_gComprobanteInfo

                    For i As Integer = 0 To UUID.Length - 1
                        Dim UUIDtmp As String = UUID(i)
                        Dim oComprobanteInterface As New EntityObjects.CLS_ComprobanteInfo
                        ' The log object is recreated on each pass so details from the previous
                        ' UUID cannot leak into this UUID's entry.
                        oBitacora = New EntityObjects.CLS_BitacoraInfo
                        ' Each UUID has its own transaction, so a failure rolls back only that
                        ' UUID's changes.
                        Dim SQL As New CLS_SqlCommandWithTransaction(ConnectionString)
                        Try
                            oComprobanteInterface = GetComprobanteInfo(Origen, UUIDtmp)

                            If oComprobanteInterface IsNot Nothing Then
                                Dim oGMaestraInfo As EntityObjects.CLS_gMaestraInfo = oGMBAL.GetEntityObjectsByUUID(UUIDtmp, SQL)
                                ' The flag is set before either branch so that both the table
                                ' update and the rebuilt master object carry the cancelled state.
                                oComprobanteInterface.IsCancelledInGuardata = True

                                ' A found record with a positive ID counts as existing; anything
                                ' else takes the creation branch.
                                If oGMaestraInfo IsNot Nothing AndAlso oGMaestraInfo.ID > 0 Then
                                    UpdateComprobanteTable(oComprobanteInterface, Origen, SQL)
                                    ' The ID is saved here because FillgMaestraObject returns a
                                    ' fresh object, and restoring the ID lets Save target the
                                    ' existing record.
                                    Dim identificador As Integer = oGMaestraInfo.ID

                                    oGMaestraInfo = FillgMaestraObject(oComprobanteInterface, Origen, ConnectionString)
                                    oGMaestraInfo.ID = identificador
                                    oGMaestraInfo.ID = oGMBAL.Save(oGMaestraInfo, Nothing, SQL)

                                    oBitacora = FillBitacoraObject(oGMaestraInfo)
                                    oBitacora.Message = "La actualización del XML ha sido satisfactoria."

                                    ' Both writes are committed together only after they have
                                    ' succeeded.
                                    SQL.CommitTransaction()

                                    Application.DoEvents()
                                Else
                                    UpdateComprobanteTable(oComprobanteInterface, Origen, SQL)

                                    oGMaestraInfo = FillgMaestraObject(oComprobanteInterface, Origen, ConnectionString)
                                    oGMaestraInfo.ID = oGMBAL.Save(oGMaestraInfo, Nothing, SQL)
                                    oBitacora = FillBitacoraObject(oGMaestraInfo)

                                    ' The voucher row is linked to the master record through the
                                    ' ID that Save just returned, and it stores that record's XML.
                                    ogComprobanteInfo = CLS_IoXMLBAL.CreategComprobanteObject(oGMaestraInfo.ID, oGMaestraInfo.XML)
                                    ogComprobanteBAL.Save(ogComprobanteInfo, SQL)
                                    oBitacora = FillBitacoraObject(oGMaestraInfo)

                                    ' The database work is committed before the file steps, so a
                                    ' later file error does not undo these writes.
                                    SQL.CommitTransaction()

                                    Dim doXML As New Xml.XmlDocument

                                    doXML.LoadXml(oGMaestraInfo.XML)
                                    ' The XML goes to a fixed file name under the startup folder,
                                    ' because FillAdditionalBooks takes a file path.
                                    doXML.Save(Path.Combine(Application.StartupPath, "FoundXML.xml"))

                                    Dim components As New CLS_AdditionalComponentsBAL With {.ConnectionString = ConnectionString}
                                    components.FillAdditionalBooks(Origen, Path.Combine(Application.StartupPath, "FoundXML.xml"), Nothing)
                                    Try
                                        ' Rethrowing sends a failed delete to the per-UUID
                                        ' handler, where it is logged as this UUID's error.
                                        File.Delete(Path.Combine(Application.StartupPath, "FoundXML.xml"))
                                    Catch ex As Exception
                                        Throw ex
                                    End Try

                                    Counter += 1
                                    Application.DoEvents()
                                End If

                            Else
                                ' This message is what the caller sees in the hashtable for a UUID
                                ' that was not found.
                                Throw New Exception("La búsqueda no localizó al UUID en la tabla de descargas.")
                            End If
                        Catch ex As Exception
                            SQL.RollBackTransaction()
                            ' If the same UUID fails twice in the list, the later message
                            ' replaces the earlier one.
                            HashMensajes(UUIDtmp) = ex.Message
                            ' Default details are filled in only when no event was set, for
                            ' example when the lookup failed before FillBitacoraObject ran.
                            If oBitacora Is Nothing OrElse String.IsNullOrEmpty(oBitacora.Evento) Then
                                oBitacora.Evento = "No durante la cancelación del UUID en bodega, no fue posible realizar la cancelación del UUID en eBook."
                                oBitacora.FechaDeEvento = Now.Date
                                oBitacora.FechaImportacion = Now.Date
                                If oComprobanteInterface IsNot Nothing Then
                                    oBitacora.FileName = oComprobanteInterface.FolioSeries
                                End If
                                oBitacora.IdgMaestra = 0
                                oBitacora.Origen = Origen
                                oBitacora.Usuario = gUsuario.Login
                                oBitacora.XML = "No se localizó el registro para el Folio-Serie"
                            End If
                            ' The exception text always replaces any success message set earlier.
                            oBitacora.Message = ex.Message
                        Finally
                            ' The log entry is saved for every UUID, whether it succeeded or
                            ' failed, without the transaction, so it survives a rollback.
                            XMLBitacora.Save(oBitacora)
                            If SQL IsNot Nothing Then
                                SQL.Dispose()
                            End If
                        End Try
                    Next

                    ' An empty hashtable means every UUID succeeded.
                    Return HashMensajes
                Catch ex As Exception
                    ' Only the message is kept, so callers lose the original exception type and
                    ' stack.
                    Throw New Exception(ex.Message)
                End Try
            End Function

        End Class

    End Class

End Namespace

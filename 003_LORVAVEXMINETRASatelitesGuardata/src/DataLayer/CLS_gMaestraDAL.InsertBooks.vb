' Takes a batch of in-memory tables held in BooksList, shifts their keys to fresh numbers, and
' passes each table to BulkInsG. InsertBooksG first reads a base number for each target table,
' through GetFolioG and, for the comprobante detail, through GetNextId. It then adds that base to
' each row's local key and to the matching foreign-key columns, so rows that pointed at each other
' by local number still match after the shift. Only after every table is renumbered does it call
' BulkInsG, and then UpdbloqG once per table. The base fields, BooksList and IsMisatix are
' instance state shared by these steps, and the result is an empty string on success or the
' exception message on failure.
Imports Oracle.ManagedDataAccess.Client
Imports System.Xml.Linq
Imports LORVAVEX.PROCNASA.GLOBAL
Imports Ionic.Zip
Imports LORVAVEX.MINETRA.CoreFoundation
Imports System.Data.SqlClient

Namespace DataLayer
    Partial Public Class CLS_gMaestraDAL
        Public Function InsertBooksG() As String

            Try
                ' Each GetFolioG call takes the table name and the field's current value, and its
                ' result replaces that field. All bases are read before any row is touched,
                ' because every loop below depends on them.
                IdMaestra = GetFolioG("Maestra", IdMaestra)
                IdComprobante = GetFolioG("gComprobante", IdComprobante)
                IdImpuestoTras = GetFolioG("gImpuestoTras", IdImpuestoTras)
                IdImpuestoRet = GetFolioG("gImpuestoRet", IdImpuestoRet)

                IdPago = GetFolioG("gPago", IdPago)
                IdPagoDocto = GetFolioG("gPagoDocto", IdPagoDocto)
                IdPagoImpuesto = GetFolioG("gPagoImpuesto", IdPagoImpuesto)
                IdPagoTras = GetFolioG("gPagoTras", IdPagoTras)
                IdPagoRet = GetFolioG("gPagoRet", IdPagoRet)

                IdRecibo = GetFolioG("tRecibo", IdRecibo)
                IdComercioExterior = GetFolioG("gComercioExterior", IdComercioExterior)
                IdComercioExteriorMercancia = GetFolioG("gComercioExteriorMercancia", IdComercioExteriorMercancia)
                IdMercanciaDescripcionEspecifica = GetFolioG("gMercanciaDescEspecifica", IdMercanciaDescripcionEspecifica)
                ' The comprobante detail base comes from GetNextId on the detail table name that
                ' CLS_MAESTRA gives for gComprobante, not from GetFolioG. Only the
                ' gImpuestoProducto loop uses it, in its IdDetalleComprobante column.
                IdDetalleComprobante = GetNextId(New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA().GetDetailTableName("gComprobante"))
                IdImpuestoProducto = GetFolioG("gImpuestoProducto", IdImpuestoProducto)
                ' The order counter is read only when IsMisatix is set, which matches the later
                ' renumbering and insert of that table.
                If IsMisatix Then
                    IdAddendanumOrden = GetFolioG("gAddendaOrden", IdAddendanumOrden)
                End If
                IdValesDeDespensa = GetFolioG("ValesDeDespensaCOM", IdValesDeDespensa)
                ' The vales detail base is the same number as the header base, and the detail loop
                ' further down adds IdValesDeDespensa directly.
                IdValesDeDespensaDET = IdValesDeDespensa

                ' Worked example: if the Maestra base is 1000 and a row holds IdMaestra 3, the row
                ' becomes 1003. Every child loop shifts its IdMaestra by the same base, so a
                ' gComprobante row holding 3 also becomes 1003 and the link survives. Keys are
                ' read through ToString and Convert.ToInt32, so a DBNull key turns into an empty
                ' string, throws FormatException, and ends in the catch.
                For Each Reg As System.Data.DataRow In BooksList.Find(Function(X) X.TableName = "Maestra").DataContent.Rows
                    Reg("IdMaestra") = IdMaestra + Convert.ToInt32(Reg("IdMaestra").ToString())
                Next

                ' Each child loop follows this pattern: its own key is shifted by its own base,
                ' and its parent key by the parent's base.
                For Each Reg As System.Data.DataRow In BooksList.Find(Function(X) X.TableName = "gComprobante").DataContent.Rows
                    Reg("IdComprobante") = IdComprobante + Convert.ToInt32(Reg("IdComprobante").ToString())
                    Reg("IdMaestra") = IdMaestra + Convert.ToInt32(Reg("IdMaestra").ToString())
                Next

                ' Detail rows have only their parent IdComprobante shifted, by the same base as
                ' their header.
                For Each Reg As System.Data.DataRow In BooksList.Find(Function(X) X.TableName = "gComprobanteDET").DataContent.Rows
                    Reg("IdComprobante") = IdComprobante + Convert.ToInt32(Reg("IdComprobante").ToString())
                Next

                ' Product tax rows hang off the comprobante detail, so their parent column is
                ' shifted by IdDetalleComprobante rather than by a folio base.
                For Each Reg As System.Data.DataRow In BooksList.Find(Function(X) X.TableName = "gImpuestoProducto").DataContent.Rows
                    Reg("IdImpuestoProducto") = IdImpuestoProducto + Convert.ToInt32(Reg("IdImpuestoProducto").ToString())
                    Reg("IdDetalleComprobante") = IdDetalleComprobante + Convert.ToInt32(Reg("IdDetalleComprobante").ToString())
                Next

                For Each Reg As System.Data.DataRow In BooksList.Find(Function(X) X.TableName = "gImpuestoTras").DataContent.Rows
                    Reg("IdImpuestoTras") = IdImpuestoTras + Convert.ToInt32(Reg("IdImpuestoTras").ToString())
                    Reg("IdMaestra") = IdMaestra + Convert.ToInt32(Reg("IdMaestra").ToString())
                Next

                For Each Reg As System.Data.DataRow In BooksList.Find(Function(X) X.TableName = "gImpuestoRet").DataContent.Rows
                    Reg("IdImpuestoRet") = IdImpuestoRet + Convert.ToInt32(Reg("IdImpuestoRet").ToString())
                    Reg("IdMaestra") = IdMaestra + Convert.ToInt32(Reg("IdMaestra").ToString())
                Next

                ' The payment tables form a chain. gPago sits under Maestra, gPagoDocto and
                ' gPagoImpuesto under gPago, and gPagoTras and gPagoRet under gPagoImpuesto. Each
                ' level reuses its parent's base, so a parent that moves by N is still matched by
                ' its children.
                For Each Reg As System.Data.DataRow In BooksList.Find(Function(X) X.TableName = "gPago").DataContent.Rows
                    Reg("IdPago") = IdPago + Convert.ToInt32(Reg("IdPago").ToString())
                    Reg("IdMaestra") = IdMaestra + Convert.ToInt32(Reg("IdMaestra").ToString())
                Next

                For Each Reg As System.Data.DataRow In BooksList.Find(Function(X) X.TableName = "gPagoDocto").DataContent.Rows
                    Reg("IdPagoDocto") = IdPagoDocto + Convert.ToInt32(Reg("IdPagoDocto").ToString())
                    Reg("IdPago") = IdPago + Convert.ToInt32(Reg("IdPago").ToString())
                Next

                For Each Reg As System.Data.DataRow In BooksList.Find(Function(X) X.TableName = "gPagoImpuesto").DataContent.Rows
                    Reg("IdPagoImpuesto") = IdPagoImpuesto + Convert.ToInt32(Reg("IdPagoImpuesto").ToString())
                    Reg("IdPago") = IdPago + Convert.ToInt32(Reg("IdPago").ToString())
                Next

                For Each Reg As System.Data.DataRow In BooksList.Find(Function(X) X.TableName = "gPagoTras").DataContent.Rows
                    Reg("IdPagoTras") = IdPagoTras + Convert.ToInt32(Reg("IdPagoTras").ToString())
                    Reg("IdPagoImpuesto") = IdPagoImpuesto + Convert.ToInt32(Reg("IdPagoImpuesto").ToString())
                Next

                For Each Reg As System.Data.DataRow In BooksList.Find(Function(X) X.TableName = "gPagoRet").DataContent.Rows
                    Reg("IdPagoRet") = IdPagoRet + Convert.ToInt32(Reg("IdPagoRet").ToString())
                    Reg("IdPagoImpuesto") = IdPagoImpuesto + Convert.ToInt32(Reg("IdPagoImpuesto").ToString())
                Next

                ' Receipt rows point at the comprobante, so their parent key uses the comprobante
                ' base.
                For Each Reg As System.Data.DataRow In BooksList.Find(Function(X) X.TableName = "tRecibo").DataContent.Rows
                    Reg("IdRecibo") = IdRecibo + Convert.ToInt32(Reg("IdRecibo").ToString())
                    Reg("IdComprobante") = IdComprobante + Convert.ToInt32(Reg("IdComprobante").ToString())
                Next

                ' The foreign trade tables form a chain of three tables: gComercioExterior under
                ' Maestra, the goods table under it, and the specific description table under the
                ' goods.
                For Each Reg As System.Data.DataRow In BooksList.Find(Function(X) X.TableName = "gComercioExterior").DataContent.Rows
                    Reg("IdComercioExterior") = IdComercioExterior + Convert.ToInt32(Reg("IdComercioExterior").ToString())
                    Reg("IdMaestra") = IdMaestra + Convert.ToInt32(Reg("IdMaestra").ToString())
                Next

                For Each Reg As System.Data.DataRow In BooksList.Find(Function(X) X.TableName = "gComercioExteriorMercancia").DataContent.Rows
                    Reg("IdComercioExteriorMercancia") = IdComercioExteriorMercancia + Convert.ToInt32(Reg("IdComercioExteriorMercancia").ToString())
                    Reg("IdComercioExterior") = IdComercioExterior + Convert.ToInt32(Reg("IdComercioExterior").ToString())
                Next

                For Each Reg As System.Data.DataRow In BooksList.Find(Function(X) X.TableName = "gMercanciaDescEspecifica").DataContent.Rows
                    Reg("IdMercanciaDescEspecifica") = IdMercanciaDescripcionEspecifica + Convert.ToInt32(Reg("IdMercanciaDescEspecifica").ToString())
                    Reg("IdComercioExteriorMercancia") = IdComercioExteriorMercancia + Convert.ToInt32(Reg("IdComercioExteriorMercancia").ToString())
                Next

                If IsMisatix Then
                    ' Find returns Nothing when no table has that name, and reading DataContent
                    ' then throws. The header rows shift by the order base, and so do the DET rows.
                    For Each Reg As System.Data.DataRow In BooksList.Find(Function(X) X.TableName = "gAddendaOrden").DataContent.Rows
                        Reg("IdAddendanumOrden") = IdAddendanumOrden + Convert.ToInt32(Reg("IdAddendanumOrden").ToString())
                    Next
                    If BooksList.Find(Function(X) X.TableName = "gAddendaOrden").DataContent IsNot Nothing AndAlso BooksList.Find(Function(X) X.TableName = "gAddendaOrdenDET").DataContent.Rows.Count() > 0 Then
                        For Each Reg As System.Data.DataRow In BooksList.Find(Function(X) X.TableName = "gAddendaOrdenDET").DataContent.Rows
                            ' Example: with an order base of 500, a detail id of 2 becomes 502. A
                            ' DBNull detail id counts as 0, so that row takes 500 itself.
                            Reg("IdAddendanumOrdenDET") = (IdAddendanumOrden + If(Not IsDBNull(Reg("IdAddendanumOrdenDET")), Reg("IdAddendanumOrdenDET"), 0))
                        Next
                    End If
                End If

                ' The detail loop runs only when the vales detail table has rows. As with the
                ' order detail, a DBNull id becomes the base itself.
                If BooksList.Find(Function(X) X.TableName = "ValesDeDespensaCOM").DataContent IsNot Nothing AndAlso BooksList.Find(Function(X) X.TableName = "ValesDeDespensaCOMDET").DataContent.Rows.Count() > 0 Then
                    For Each Reg As System.Data.DataRow In BooksList.Find(Function(X) X.TableName = "ValesDeDespensaCOMDET").DataContent.Rows
                        Reg("IdValesDeDespensaCOMDET") = (IdValesDeDespensa + If(Not IsDBNull(Reg("IdValesDeDespensaCOMDET")), Reg("IdValesDeDespensaCOMDET"), 0))
                    Next
                End If
                ' Inserts start only after all renumbering is done, with Maestra first and its
                ' child tables after it. A table missing from BooksList makes the lambda lookup
                ' return Nothing before BulkInsG is called.
                BulkInsG("Maestra", "gMaestra", BooksList.Find(Function(X) X.TableName = "Maestra").DataContent)
                BulkInsG("gComprobante", "gMaestra", BooksList.Find(Function(X) X.TableName = "gComprobante").DataContent)
                BulkInsG("gComprobante", "tRecibo", BooksList.Find(Function(X) X.TableName = "gComprobanteDET").DataContent)
                BulkInsG("gImpuestoProducto", "gMaestra", BooksList.Find(Function(X) X.TableName = "gImpuestoProducto").DataContent)
                BulkInsG("gImpuestoTras", "gMaestra", BooksList.Find(Function(X) X.TableName = "gImpuestoTras").DataContent)
                BulkInsG("gImpuestoRet", "gMaestra", BooksList.Find(Function(X) X.TableName = "gImpuestoRet").DataContent)
                BulkInsG("gPago", "gMaestra", BooksList.Find(Function(X) X.TableName = "gPago").DataContent)
                BulkInsG("gPagoDocto", "gMaestra", BooksList.Find(Function(X) X.TableName = "gPagoDocto").DataContent)
                BulkInsG("gPagoImpuesto", "gMaestra", BooksList.Find(Function(X) X.TableName = "gPagoImpuesto").DataContent)
                BulkInsG("gPagoTras", "gMaestra", BooksList.Find(Function(X) X.TableName = "gPagoTras").DataContent)
                BulkInsG("gPagoRet", "gMaestra", BooksList.Find(Function(X) X.TableName = "gPagoRet").DataContent)
                BulkInsG("tRecibo", "gMaestra", BooksList.Find(Function(X) X.TableName = "tRecibo").DataContent)
                BulkInsG("gComercioExterior", "gMaestra", BooksList.Find(Function(X) X.TableName = "gComercioExterior").DataContent)
                BulkInsG("gComercioExteriorMercancia", "gMaestra", BooksList.Find(Function(X) X.TableName = "gComercioExteriorMercancia").DataContent)
                BulkInsG("gMercanciaDescEspecifica", "gMaestra", BooksList.Find(Function(X) X.TableName = "gMercanciaDescEspecifica").DataContent)

                ' The order tables are inserted under the same IsMisatix flag that gated their
                ' base and renumbering.
                If IsMisatix Then
                    BulkInsG("gAddendaOrden", "gMaestra", BooksList.Find(Function(X) X.TableName = "gAddendaOrden").DataContent)
                    BulkInsG("gAddendaOrden", "gComprobante", BooksList.Find(Function(X) X.TableName = "gAddendaOrdenDET").DataContent)
                End If

                ' The vales tables are passed to BulkInsG only when the configured license
                ' connection string equals CONN_STRING_COMP_ADD_VAL_DESP. Their detail ids were
                ' renumbered above whatever this comparison gives.
                If LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_LICENSE = CONN_STRING_COMP_ADD_VAL_DESP Then
                    BulkInsG("ValesDeDespensaCOM", "gMaestra", BooksList.Find(Function(X) X.TableName = "ValesDeDespensaCOM").DataContent)
                    BulkInsG("ValesDeDespensaCOM", "gComprobante", BooksList.Find(Function(X) X.TableName = "ValesDeDespensaCOMDET").DataContent)
                End If

                ' UpdbloqG runs only after every insert has returned. It is called once for each
                ' table whose base was read at the top, except that gComprobante is called twice
                ' with different second arguments.
                UpdbloqG("Maestra", "gMaestra")
                UpdbloqG("gComprobante", "gMaestra")
                UpdbloqG("gComprobante", "gComprobante")
                UpdbloqG("gImpuestoProducto", "gMaestra")
                UpdbloqG("gImpuestoTras", "gMaestra")
                UpdbloqG("gImpuestoRet", "gMaestra")
                UpdbloqG("gPago", "gMaestra")
                UpdbloqG("gPagoDocto", "gMaestra")
                UpdbloqG("gPagoImpuesto", "gMaestra")
                UpdbloqG("gPagoTras", "gMaestra")
                UpdbloqG("gPagoRet", "gMaestra")
                UpdbloqG("tRecibo", "gMaestra")
                UpdbloqG("gComercioExterior", "gMaestra")
                UpdbloqG("gComercioExteriorMercancia", "gMaestra")
                UpdbloqG("gMercanciaDescEspecifica", "gMaestra")

                ' This call runs under the same flag as the order counter read and insert.
                If IsMisatix Then
                    UpdbloqG("gAddendaOrden", "gMaestra")
                End If

                ' This call sits outside both the IsMisatix check and the license check, so it
                ' runs on every successful pass.
                UpdbloqG("ValesDeDespensaCOM", "gMaestra")
                ' The empty string signals success to the caller, so a caller that tests for a
                ' non-empty result can tell failure apart.
                Return ""

            Catch ex As Exception
                ' Every exception from a lookup, conversion, insert or update lands here. Inserts
                ' or updates completed before the failure are not reversed by this method, and the
                ' caller gets only the message text.
                Return ex.Message
            End Try

        End Function

    End Class
End Namespace

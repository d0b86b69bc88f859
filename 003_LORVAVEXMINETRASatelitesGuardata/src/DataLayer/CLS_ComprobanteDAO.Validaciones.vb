' Adds lookup and validation queries to CLS_ComprobanteDAO: reading a cancellation acknowledgement
' XML by UUID, listing cancelled payments for a client RFC, pruning already chosen payment rows,
' loading one comprobante by UUID and book or by document number and date, and checking whether a
' folio, UUID or purchase order already exists. Every query is SQL text built by formatting
' fragments from the CASE_* constant classes with table names resolved through
' CLS_MAESTRA.GetHeaderTableName, and with single quotes in caller values doubled. The text is run
' through SqlHelper or a CLS_SqlCommandWithTransaction against Me.ConnectionString, the only state
' the methods share. Failures are caught and raised again as a new Exception that carries the
' original message. Option Strict Off lets Object results be assigned to strings and lets a string
' be compared with a number.
Option Strict Off
Imports System.Text
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.NorlaVik.DataLayer.Complementos
Imports LORVAVEX.MINETRA.CoreFoundation
Imports Ionic.Zip
Imports ThoughtWorks.QRCode.Codec
Imports System.Security.Cryptography
Imports System.Xml
Imports Ionic.Zip.ReadOptions

Namespace DataLayer
    Partial Public Class CLS_ComprobanteDAO
        Inherits CLS_BaseDataObject

        ''' <summary>
        ''' Este metodo obtiene el xml si es que existe alguna cancelacion
        ''' </summary>
        Public Function GetXmlAcuseCancelado(ByVal UUID As String) As String
            Try

                ' Only whitespace or Nothing is rejected here; any other text goes straight into
                ' the WHERE clause.
                If String.IsNullOrWhiteSpace(UUID) Then
                    Throw New Exception("Se requiere indicar un UUID valido")
                End If

                Dim AcuseXml As String = String.Empty
                ' AcuseXml is still empty at this point, so prefixing it adds nothing. The
                ' statement is joined from the CASE_AcuseCancelado_Select fragments, most of them
                ' formatted with the Sat_AcuseCancelacion name, and filtered by UUID. Doubling
                ' quotes keeps a value like A'B inside the literal as A''B. ExecuteScalar yields
                ' the first column of the first row, which Option Strict Off converts to String.
                AcuseXml = SqlHelper.ExecuteScalar(AcuseXml + String.Format(
                    CASE_AcuseCancelado_Select.Case1 + CASE_AcuseCancelado_Select.FromTable,
                    CASE_AcuseCancelado_Select.Sat_AcuseCancelacion) +
                    String.Format(CASE_AcuseCancelado_Select.CASE_AcuseCancelado_Inner,
                                   CASE_AcuseCancelado_Select.Sat_AcuseCancelacion) +
                    String.Format("Where C.UUID = '{0}' ", UUID.Replace("'", "''"), CASE_AcuseCancelado_Select.Sat_AcuseCancelacion) +
                    String.Format(CASE_AcuseCancelado_Select.sat_codigo, CASE_AcuseCancelado_Select.Sat_AcuseCancelacion) +
                    String.Format(CASE_AcuseCancelado_Select.Case2, CASE_AcuseCancelado_Select.Sat_AcuseCancelacion) +
                   CASE_AcuseCancelado_Select.Case3, Me.ConnectionString)

                Return AcuseXml
            Catch ex As Exception
                ' The validation error above is wrapped too, so callers see one message that puts
                ' the prefix before the inner text.
                Throw New Exception(String.Format("Error al Obtener el Xml del Acuse de Cancelacion. {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Este metodo obtiene El RFC, y RazonSocial de los pagos cancelados
        ''' </summary>
        Public Function GetAyudaPagosCancelados(ByVal RFCCliente As String) As DataTable
            Try
                Dim objMaestra As New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                ' Three header table names are resolved from different book names, and only the
                ' first one decides below whether the query runs at all.
                Dim Guardata30_ComprobanteRecibidoHeader As String = objMaestra.GetHeaderTableName(Facturas.CLS_FacturaDAO.BookName)
                Dim Guardata30_ComprobanteRecibidoHeader2 As String = objMaestra.GetHeaderTableName(CLS_ComprobanteDAO.BookName1)
                Dim Guardata30_RecepcionPagos As String = objMaestra.GetHeaderTableName(CLS_RecepcionPagosDAO.BookName2)
                If Not String.IsNullOrEmpty(Guardata30_ComprobanteRecibidoHeader) Then
                    ' The statement is built line by line from the numbered fragments. The
                    ' RecepcionPagos table is spliced in at Case12 and Case32, and the second
                    ' comprobante header at Case14 and Case19.
                    Dim strSelect As New Text.StringBuilder(CASE_AyudaPagosCancelados.Case1)
                    strSelect.AppendLine()

                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case2)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case3)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case4)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case5)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case6)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case7)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case8)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case9)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case10)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case11)
                    strSelect.AppendLine(String.Format(CASE_AyudaPagosCancelados.Case12, Guardata30_RecepcionPagos))
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case13)
                    strSelect.AppendLine(String.Format(CASE_AyudaPagosCancelados.Case14, Guardata30_ComprobanteRecibidoHeader2))
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case15)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case16)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case17)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case18)
                    strSelect.AppendLine(String.Format(CASE_AyudaPagosCancelados.Case19, Guardata30_ComprobanteRecibidoHeader2))
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case20)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case21)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case22)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case23)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case24)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case25)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case26)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case27)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case28)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case29)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case30)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case31)
                    strSelect.AppendLine(String.Format(CASE_AyudaPagosCancelados.Case32, Guardata30_RecepcionPagos))
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case33)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case34)
                    ' A Nothing RFC becomes an empty string before its quotes are doubled, so
                    ' formatting never fails on a null client.
                    strSelect.AppendLine(String.Format(CASE_AyudaPagosCancelados.Case35, If(RFCCliente, String.Empty).Replace("'", "''")))
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case36)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case37)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case27)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case38)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case39)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case40)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case41)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case42)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case43)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case44)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case45)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case46)
                    strSelect.AppendLine(CASE_AyudaPagosCancelados.Case47)
                    ' An empty result and a missing header table both end as Nothing, so callers
                    ' cannot tell the two apart.
                    Dim dt As DataTable = SqlHelper.ExecuteDatatable(strSelect.ToString(), Me.ConnectionString)
                    If dt IsNot Nothing Then
                        If dt.Rows.Count > 0 Then
                            Return dt
                        End If
                    End If
                    Return Nothing

                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Se encarga de remover las serie de pago ya seleccionados
        ''' </summary>
        ''' <param name="dt">tabla con serie de pago</param>
        Public Function RemoverSeriePago(ByVal dt As DataTable, ByVal dtPagos As DataTable) As DataTable
            Try

                Dim RemoverRow As DataRow
                Dim PosActual As Integer
                Dim Contador As Integer
                ' The For bound is fixed at the starting row count. Delete removes a row that was
                ' newly added outright, but only marks an unchanged row as Deleted, so dt.Rows may
                ' shrink while this loop runs.
                For PosActual = 0 To dt.Rows.Count - 1
                    RemoverRow = dt.Rows(PosActual)
                    For Each rowPagos As DataRow In dtPagos.Rows
                        ' UUIDs are compared as strings, and the inner loop stops at the first
                        ' payment with the same UUID.
                        If RemoverRow("UUID").ToString = rowPagos("UUID").ToString Then
                            RemoverRow.Delete()
                            Exit For
                        End If
                    Next
                    ' Contador equals PosActual + 1 after this step. Comparing it with the live
                    ' row count ends the loop before PosActual can point past the end of a
                    ' collection that shrank.
                    Contador += 1
                    If Contador >= dt.Rows.Count Then Exit For

                Next

                Dim rows() As DataRow
                For Each rowPagos As DataRow In dtPagos.Rows
                    ' Select returns only current rows, so rows marked Deleted above are skipped.
                    ' Any remaining row with a matching UUID is flagged below, which requires dt
                    ' to have a Busquedas column.
                    rows = dt.Select(String.Format("UUID='{0}'", rowPagos("UUID")))
                    If rows.Length > 0 Then
                        For Each item In rows
                            item.Item("Busquedas") = True
                        Next

                    End If
                Next
                Return dt
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Obtiene un comprobante a partir del UUID y la llave primaria
        ''' </summary>
        Public Function GetComprobante2(ByVal UUID As String, ByVal BooId As Integer) As CLS_ComprobanteInfo
            Dim objComprobante As CLS_ComprobanteInfo = Nothing
            Try
                ' Both an empty UUID and a BooId of zero or less are refused before any lookup
                ' runs.
                If String.IsNullOrEmpty(UUID) OrElse BooId <= 0 Then
                    Throw New Exception(CASE_ApprovalDAO.CASE_UUIDAndBook)
                End If
                Dim objMaestra As New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                ' The book id is mapped to its header table, and an unknown book stops the call
                ' with the formatted CASE1 message.
                Dim TableName As String = objMaestra.GetHeaderTableName(BooId)
                If String.IsNullOrEmpty(TableName) Then
                    Throw New Exception(String.Format(CASE_ApprovalDAO.CASE1, BooId))
                End If
                Dim strSelect As New StringBuilder
                ' The select uses the field list from GetComprobanteFieldList(False), the resolved
                ' table, the UUID column name and the escaped UUID value.
                strSelect.AppendLine(String.Format(CASE_ApprovalDAO.Case2, GetComprobanteFieldList(False), TableName, CASE_ApprovalDAO.UUID, UUID.Replace("'", "''")))
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(strSelect.ToString, Me.ConnectionString)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Only the first returned row is mapped through GetComprobante, and with no
                    ' rows the method returns Nothing.
                    objComprobante = Me.GetComprobante(dt.Rows(0))
                End If
            Catch ex As Exception
                ' The message is written to the console before being thrown, so it appears even if
                ' the caller swallows the exception.
                Dim mensaje As String = String.Format(CASE_ApprovalDAO.Mensaje, ex.Message)
                Console.WriteLine(mensaje)
                Throw New Exception(mensaje)
            End Try
            Return objComprobante
        End Function

        ''' <summary>
        ''' Obtiene un comprobante a partir del numero de documento y la fecha de alta
        ''' </summary>
        Public Function GetComprobanteByNum_DocFecha(ByVal Num_Doc As String, ByVal FechaAlta As Date) As CLS_ComprobanteInfo

            Dim objComprobante As CLS_ComprobanteInfo = Nothing
            Try
                ' Under Option Strict Off the string is converted to a number for this test.
                ' Nothing converts to 0 and is refused, and non-numeric text fails the conversion
                ' and leaves through the Catch.
                If Num_Doc <= 0 Then
                    Throw New Exception(CASE_ApprovalDAO.CASE_UUIDAndBook)
                End If

                Dim strAnio As String = Format(FechaAlta.Year, CASE_OrdenCompraDAO.Case2)
                ' Months 1 to 9 go through the Case1 format, while months 10 to 12 are used as
                ' they are; for example, November becomes "11".
                Dim strMesFechaAlta As String = IIf(FechaAlta.Month < 10, String.Format(CASE_OrdenCompraDAO.Case1, FechaAlta.Month), FechaAlta.Month.ToString)
                ' The monthly book name combines the Guardata30_ComprobanteRecibido base name with
                ' the formatted year and month, so each month resolves to its own header table.
                Dim BookNameMes As String = String.Format(CASE_OrdenCompraDAO.StringComprobante, CASE_OrdenCompraDAO.Guardata30_ComprobanteRecibido, strAnio, strMesFechaAlta)

                Dim objMaestra As New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                Dim TableName As String = objMaestra.GetHeaderTableName(BookNameMes)

                Dim dtb As System.Text.StringBuilder
                dtb = New Text.StringBuilder
                ' The escaped document number is placed into the CASE_OC statement together with
                ' the monthly table name.
                dtb.AppendLine(String.Format(CASE_OrdenCompraDAO.CASE_OC, TableName, If(Num_Doc, String.Empty).Replace("'", "''")))
                If String.IsNullOrEmpty(dtb.ToString.Trim) = False Then
                    Dim dt As DataTable = SqlHelper.ExecuteDatatable(dtb.ToString, Me.ConnectionString, 90)
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        objComprobante = Me.GetComprobante(dt.Rows(0))
                    End If
                End If

            Catch ex As Exception
                Dim mensaje As String = String.Format(CASE_OrdenCompraDAO.message, ex.Message)
                Console.WriteLine(mensaje)
                Throw New Exception(mensaje)
            End Try
            Return objComprobante
        End Function

        Public Function FolioRepetidoBMensual(ByVal FolioNumber As String, ByVal Fecha As Date) As Boolean
            Dim Valido As Boolean = False
            Try
                ' The Using block disposes the transaction wrapper on both the success path and
                ' the exception path.
                Using objSqlTransaction As New CLS_SqlCommandWithTransaction(Me.ConnectionString)

                    Dim sqlSelect As New System.Text.StringBuilder
                    ' First the current monthly book is looked up by year and two-digit month; for
                    ' example, March is padded to "03".
                    sqlSelect.AppendFormat(CASE_folio_USO.CASE_BookActual, Fecha.Year, Fecha.Month.ToString.PadLeft(2, "0"c))
                    Dim dt As DataTable = objSqlTransaction.ExecuteDatable(sqlSelect.ToString)
                    ' When no book exists for that month, the method returns False without
                    ' searching for the folio.
                    If dt.Rows.Count > 0 Then
                        sqlSelect.Clear()
                        ' The second query searches the found book, identified by its Book_ID
                        ' value, in the folio number column for the escaped folio.
                        sqlSelect.AppendFormat(CASE_folio_USO.strStringUUID, dt.Rows(0).Item(CASE_folio_USO.strBook_ID), CASE_folio_USO.strFolioNumber, If(FolioNumber, String.Empty).Replace("'", "''"))
                        dt.Clear()
                        dt = objSqlTransaction.ExecuteDatable(sqlSelect.ToString)
                        ' True here means the folio is already present, so True reports a repeat
                        ' rather than validity.
                        If dt.Rows.Count > 0 Then
                            Valido = True
                        End If
                    End If
                End Using
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Valido
        End Function

        Public Function UniqueUUIDBMes(ByVal UUID As String, ByVal Fecha As Date) As Boolean
            Dim Valido As Boolean = False
            Try
                Using objSqlTransaction As New CLS_SqlCommandWithTransaction(Me.ConnectionString)

                    Dim sqlSelect As New System.Text.StringBuilder
                    ' The same monthly book lookup as in FolioRepetidoBMensual, but the later test
                    ' is inverted.
                    sqlSelect.AppendFormat(CASE_folio_USO.CASE_BookActual, Fecha.Year, Fecha.Month.ToString.PadLeft(2, "0"c))
                    Dim dt As DataTable = objSqlTransaction.ExecuteDatable(sqlSelect.ToString)
                    If dt.Rows.Count > 0 Then
                        sqlSelect.Clear()
                        sqlSelect.AppendFormat(CASE_folio_USO.strStringUUID, dt.Rows(0).Item(CASE_folio_USO.strBook_ID), CASE_AyudaPagosCancelados.UUID, If(UUID, String.Empty).Replace("'", "''"))
                        dt.Clear()
                        dt = objSqlTransaction.ExecuteDatable(sqlSelect.ToString)
                        ' True is returned only when the month's book exists and holds no row with
                        ' this UUID. A missing book gives False, just like a duplicate.
                        If dt.Rows.Count = 0 Then
                            Valido = True
                        End If
                    End If
                End Using
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Valido
        End Function

        Public Function ValidFolioSerie(ByVal FolioSerie As String) As DataTable
            Dim dtFolioSerie As DataTable = Nothing
            Try
                Using objSqlTransaction As New CLS_SqlCommandWithTransaction(Me.ConnectionString)
                    Dim sqlSelect As New System.Text.StringBuilder
                    ' The escaped folio series is formatted into SelectFolioSerie.
                    sqlSelect.AppendFormat(CASE_folio_USO.SelectFolioSerie, If(FolioSerie, String.Empty).Replace("'", "''"))
                    Dim dt As DataTable = objSqlTransaction.ExecuteDatable(sqlSelect.ToString)
                    ' The table is returned only when it has rows; otherwise the caller gets
                    ' Nothing.
                    If dt.Rows.Count > 0 Then
                        dtFolioSerie = dt
                    End If
                End Using
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return dtFolioSerie
        End Function

        ''' <summary>
        ''' No return type is declared, so under Option Strict Off the Boolean result is returned as
        ''' Object.
        ''' </summary>
        Public Function UniqueUUIDSerie(ByVal UUID As String, ByVal TabEnc As String)
            Dim Valido As Boolean = False
            Try
                Using objSqlTransaction As New CLS_SqlCommandWithTransaction(Me.ConnectionString)

                    Dim sqlSelect As New System.Text.StringBuilder
                    ' TabEnc is placed directly as the table argument, whereas the monthly methods
                    ' pass a Book_ID value from their first query.
                    sqlSelect.AppendFormat(CASE_folio_USO.strStringUUID, TabEnc, CASE_AyudaPagosCancelados.UUID, If(UUID, String.Empty).Replace("'", "''"))
                    Dim dt As DataTable = objSqlTransaction.ExecuteDatable(sqlSelect.ToString)
                    ' True means the UUID does not yet appear in the given table.
                    If dt.Rows.Count = 0 Then
                        Valido = True
                    End If
                End Using
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Valido
        End Function

        ''' <summary>
        ''' Valida si la OC ya fue capturada con anterioridad 
        ''' </summary>
        Public Function ValidarOC(ByVal OrdenCompra As String, ByVal Book_Name As String) As Integer
            Try

                Dim sqlSelect As New Text.StringBuilder
                Dim objMaestra As New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                ' The caller's book name is mapped to its header table before the order number is
                ' searched there.
                Dim Guardata30_ComprobanteRecibidoHeader As String = objMaestra.GetHeaderTableName(Book_Name)
                sqlSelect.AppendFormat(CASE_OrdenCompraDAO.sqlComprobanteRecibido, Guardata30_ComprobanteRecibidoHeader, If(OrdenCompra, String.Empty).Replace("'", "''"))
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(sqlSelect.ToString, Me.ConnectionString)
                ' Any matching row gives 1 and no rows gives 0, so the result works as a flag
                ' rather than a count.
                If dt.Rows.Count > 0 Then
                    Return 1
                Else
                    Return 0
                End If
            Catch ex As Exception
                ' Any failure, including a missing book or a query error, is raised to the caller
                ' with its message.
                Throw New Exception(ex.Message)
            End Try
        End Function
    End Class
End Namespace

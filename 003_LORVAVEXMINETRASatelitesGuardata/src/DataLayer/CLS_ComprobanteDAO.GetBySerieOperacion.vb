Imports System.Text
Imports System.Xml.Serialization
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.CFDLib
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.CFDLib.CFDv3
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_ComprobanteInfo

Namespace DataLayer

Partial Public Class CLS_ComprobanteDAO
    Inherits CLS_BaseDataObject

#Region "Métodos Públicos"

    ''' <summary>
    ''' Turns rows of comprobante data into CLS_ComprobanteInfo objects and finds a single
    ''' comprobante by serie and operation, by book id and document number, or by serie and folio.
    ''' Every lookup builds SQL text, runs it with SqlHelper.ExecuteDatatable against
    ''' ConnectionString and passes the first returned row to the row-mapping overload. The
    ''' serie-based lookups first fetch a list of table names, then join one SELECT per table with
    ''' SQL_UNION, so a single round trip searches many tables. A lookup with no match returns
    ''' Nothing. Invalid arguments and any other failure reach the caller as a new Exception whose
    ''' message comes from an error template and is also written to the console.
    ''' </summary>
    Public Function GetComprobante(ByVal Row As DataRow) As CLS_ComprobanteInfo
        Try

            Dim newComprobante As New CLS_ComprobanteInfo

            With newComprobante
                ' IdComprobante and the other columns read without an IsDBNull test must be
                ' non-null in every row passed in. A DBNull there makes the assignment throw, and
                ' the Catch passes that exception on to the caller.
                .Id = Row.Item("IdComprobante")

                If Not IsDBNull(Row.Item("Id_Ct")) Then
                    .ComprobanteBookId = Row.Item("Id_Ct")
                End If

                ' ToString turns DBNull into an empty string, so text columns read this way never
                ' fail on null; they just come back empty.
                .Version = Row.Item("Versión").ToString()
                .FolioApprovalNumber = Row.Item("FolioApprovalNumber")
                .FolioApprovalYear = Row.Item("FolioApprovalYear")
                .FolioSeries = Row.Item("Serie").ToString()

                If Not IsDBNull(Row.Item("FolioNumber")) Then
                    .FolioNumber = Row.Item("FolioNumber")

                End If
                .CertificateSerialNumber = Row.Item("NumeroCertificado").ToString()
                .OriginalString = Row.Item("CadenaOriginalSat").ToString()
                .DigitalSeal = Row.Item("SelloDigital").ToString()
                ' The stored XML is trimmed, then one leading backslash is dropped. For example,
                ' "\<?xml" becomes "<?xml". Only a single character is removed, so two leading
                ' backslashes leave one.
                .CFDXML = Row.Item("CFDXML").ToString().Trim()
                If .CFDXML.StartsWith("\") Then
                    .CFDXML = .CFDXML.Remove(0, 1)
                End If


                .InvoiceDate = Row.Item("Expedición")
                .CreatedOn = Row.Item("FechaCreacion")
                .OperationType = Row.Item("Modalidad")
                .SerieId = Row.Item("CBId")

                If Not IsDBNull(Row.Item("Id_CB")) Then
                    .OperationBookId = Row.Item("Id_CB")
                End If

                .OperationId = Row.Item("CId")

                If Not IsDBNull(Row.Item("Envio")) Then
                    .IsSent = Row.Item("Envio")

                End If
                .Email = Row.Item("EMail").ToString()



                .IsCancelled = Row.Item("Cancelado")

                ' IIf evaluates both arguments before choosing, so Row.Item is read even in the
                ' null case. It returns DBNull there, and the Nothing branch is taken.
                .CancelledOn = IIf(Not IsDBNull(Row.Item("CanceladoEl")), Row.Item("CanceladoEl"), Nothing)

                If Not IsDBNull(Row.Item("isCancelledSAT")) Then
                    .isCancelledSAT = Row.Item("isCancelledSAT")
                End If

                If Not IsDBNull(Row.Item("CanceladoTimestamp")) Then
                    ' The Object value is compared with a Date through late binding. Only dates
                    ' after 1900-01-01 are copied; that date itself or anything earlier leaves
                    ' CancelledOnSAT at its default.
                    If IsDate(Row.Item("CanceladoTimestamp")) AndAlso Row.Item("CanceladoTimestamp") > New Date(1900, 1, 1) Then
                        .CancelledOnSAT = Row.Item("CanceladoTimestamp")
                    End If
                End If

                ' A null isProgramado or isPaid reads as False rather than leaving the property
                ' unset.
                .IsProgramado = IIf(Not IsDBNull(Row.Item("isProgramado")), Row.Item("isProgramado"), False)

                .IsPaid = IIf(Not IsDBNull(Row.Item("isPaid")), Row.Item("isPaid"), False)



                If Not IsDBNull(Row.Item("PaidOn")) Then
                    If IsDate(Row.Item("PaidOn")) AndAlso Row.Item("PaidOn") > New Date(1900, 1, 1) Then
                        .PaidOn = Row.Item("PaidOn")
                    End If
                End If

                .NumeroControl = Row.Item("NumeroControl").ToString()

                .ReceptorRfc = Row.Item("ReceptorRfc").ToString()
                .ReceptorName = Row.Item("IMP_Num").ToString()

                .SubTotal = Row.Item("SubTotal")
                .Iva = Row.Item("IVA")

                ' The retention amounts are optional. A null leaves IvaRetenido or IsrRetenido at
                ' whatever value the new object starts with.
                If Not IsDBNull(Row.Item("IvaRET")) Then
                    .IvaRetenido = Row.Item("IvaRET")

                End If
                If Not IsDBNull(Row.Item("IsrRET")) Then
                    .IsrRetenido = Row.Item("IsrRET")
                End If
                .Total = Row.Item("MTotal")
                .UUID = Row.Item("UUID").ToString().Trim()

                If Not IsDBNull(Row.Item("TimbreFechaTimbrado")) Then
                    .FechaTimbrado = Row.Item("TimbreFechaTimbrado")

                End If

                .EmisorClave = Row.Item("Id_Emp").ToString().Trim()
                .EmisorRFC = Row.Item("RazonSocialRFC").ToString().Trim()
                .EmisorName = Row.Item("EMP_Num").ToString().Trim()
                ' DBNull.ToString() gives an empty string, so a null and an empty Moneda both
                ' become "PESO"; any other text is kept as stored.
                .Moneda = IIf(String.IsNullOrEmpty(Row.Item("Moneda").ToString()) OrElse Row.Item("Moneda").ToString() = "", "PESO", Row.Item("Moneda").ToString())

                If Not IsDBNull(Row.Item("Paridad")) Then
                    .Paridad = Row.Item("Paridad")
                End If

                If Not IsDBNull(Row.Item("Departamento")) Then
                    .Departamento = Row.Item("Departamento")
                End If

                If Not IsDBNull(Row.Item("isInGuardata")) Then
                    .IsInGuardata = Row.Item("isInGuardata")
                End If

                If Not IsDBNull(Row.Item("isValid")) Then
                    .IsValid = Row.Item("isValid")
                End If

                If Not IsDBNull(Row.Item("isCancelledInGuardata")) Then
                    .IsCancelledInGuardata = Row.Item("isCancelledInGuardata")
                End If

                If Not IsDBNull(Row.Item("PDFFile")) Then
                    .PDFFile = Row.Item("PDFFile")
                End If

                If Not IsDBNull(Row.Item("DN2")) Then
                    .ClaveCliente = Row.Item("DN2")
                End If

                If Not IsDBNull(Row.Item("AcuseCancelado")) Then
                    .AcuseCancelado = Row.Item("AcuseCancelado")
                End If

                If Not IsDBNull(Row.Item("PSECFDI")) Then
                    .PSECFDI = Row.Item("PSECFDI").ToString()
                End If

                If Not IsDBNull(Row.Item("TotalEnLetras")) Then
                    .TotalEnLetras = Row.Item("TotalEnLetras").ToString()
                End If

                If Not IsDBNull(Row.Item("CertificadoSAT")) Then
                    .CertificadoSAT = Row.Item("CertificadoSAT").ToString()
                End If

                If Not IsDBNull(Row.Item("TimbreDigital")) Then
                    .TimbreDigital = Row.Item("TimbreDigital").ToString()
                End If

                ' These five columns are checked with Columns.Contains first, so rows from queries
                ' that do not select them still map. The optional columns without that check must
                ' exist in the result even when null, because Row.Item throws on a column name the
                ' table lacks.
                If Row.Table.Columns.Contains("CancelacionFechaActualizacionSAT") AndAlso Not IsDBNull(Row.Item("CancelacionFechaActualizacionSAT")) Then
                    ' CDate forces the value to a Date; a non-date value throws here and
                    ' propagates.
                    .FechaActualizacionSAT = CDate(Row.Item("CancelacionFechaActualizacionSAT"))
                End If
                If Row.Table.Columns.Contains("EstatusSAT") AndAlso Not IsDBNull(Row.Item("EstatusSAT")) Then
                    .EstatusSAT = Row.Item("EstatusSAT")
                End If

                If Row.Table.Columns.Contains("relacion") AndAlso Not IsDBNull(Row.Item("relacion")) Then
                    .EstatusRelacion = Row.Item("relacion")
                End If

                If Row.Table.Columns.Contains("Sucursal") AndAlso Not IsDBNull(Row.Item("Sucursal")) Then
                    .Sucursal = Row.Item("Sucursal")
                End If

                'aqui se agrego Lugar Expedición
                If Row.Table.Columns.Contains("LugarExpedición") AndAlso Not IsDBNull(Row.Item("LugarExpedición")) Then
                    .LugarExpedicion = Row.Item("LugarExpedición")
                End If


                ' EstadoPagado through AgrupacionId are copied only when non-null. Each keeps its
                ' default otherwise.
                If Not IsDBNull(Row.Item("EstadoPagado")) Then
                    .EstadoPagado = Row.Item("EstadoPagado")
                End If

                If Not IsDBNull(Row.Item("EstatusCancelacion")) Then
                    .EstatusCancelacion = Row.Item("EstatusCancelacion")
                End If

                If Not IsDBNull(Row.Item("PSECFDICAN")) Then
                    .PSECFDICAN = Row.Item("PSECFDICAN")
                End If
                If Not IsDBNull(Row.Item("FolioCancelacion")) Then
                    .FolioCancelacion = Row.Item("FolioCancelacion")
                End If

                If Not IsDBNull(Row.Item("Cliente")) Then
                    .IDCliente = Row.Item("Cliente")
                End If

                If Not IsDBNull(Row.Item("AgrupacionId")) Then
                    .AgrupacionId = Row.Item("AgrupacionId")
                End If
            End With

            Return newComprobante

        Catch ex As Exception
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Delegates the query to GetComprobanteAsTable and maps only its first row. The caller's
    ''' ComprobanteBookId then replaces whatever Id_Ct gave, so the argument's book id always wins.
    ''' The result is Nothing when the table is Nothing or empty.
    ''' </summary>
    Public Function GetComprobante(ByVal ComprobanteInfo As CLS_ComprobanteInfo) As CLS_ComprobanteInfo
        Dim dt As DataTable
        Dim dr As DataRow
        Dim Comprobante As CLS_ComprobanteInfo = Nothing

        Try

            dt = GetComprobanteAsTable(ComprobanteInfo)

            If Not dt Is Nothing Then

                If dt.Rows.Count > 0 Then

                    dr = dt.Rows(0)
                    Comprobante = GetComprobante(dr)
                    Comprobante.ComprobanteBookId = ComprobanteInfo.ComprobanteBookId
                End If

            End If

            Return Comprobante

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'Obtener Comprobante por Serie y Operación
    Public Function GetComprobante(ByVal SerieName As String, ByVal OperationId As Integer) As CLS_ComprobanteInfo
        ' Looks for a row matching Serie and CId in every table listed by SQL_SELECT_TABLE_NAMES.
        ' A Nothing SerieName or an OperationId of zero or less throws ERROR_INVALID_ARGUMENTS,
        ' which the Catch rewraps like any other failure.
        Dim strCommand As StringBuilder
        Dim dr As DataRow
        Dim dt, dt2 As DataTable
        Dim Comprobante As CLS_ComprobanteInfo = Nothing

        Try
            ' An empty SerieName passes this test; only Nothing is rejected.
            If Not SerieName Is Nothing AndAlso (OperationId > 0) Then

                dt = SqlHelper.ExecuteDatatable(SQL_SELECT_TABLE_NAMES, ConnectionString, 90)

                strCommand = New StringBuilder

                If Not dt Is Nothing Then

                    If dt.Rows.Count > 0 Then

                        ' Rows with an empty tName are skipped. SQL_UNION goes before every SELECT
                        ' except the first, judged by whether the builder already has text. For
                        ' tables A and B the result is SELECT…A, then UNION, then SELECT…B, each
                        ' on its own line.
                        For Each dr In dt.Rows
                            If Not String.IsNullOrEmpty(dr("tName").ToString()) Then
                                If Not String.IsNullOrEmpty(strCommand.ToString().Trim()) Then
                                    strCommand.AppendLine(SQL_UNION)
                                End If
                                ' Template slots: {0} field list, {1} table name, {2} "Serie", {3}
                                ' serie with each single quote doubled so it stays inside a SQL
                                ' string literal (O'B becomes O''B), {4} "CId", {5} OperationId.
                                strCommand.AppendLine(String.Format(SQL_COMPROBANTE_GET_BY_OPERATION, GetComprobanteFieldList(False), dr("tName").ToString().Trim(), "Serie", SerieName.Replace("'", "''"), "CId", OperationId))
                            End If
                        Next

                    End If
                End If

                ' When no table names came back, no query runs and Nothing is returned.
                If Not String.IsNullOrEmpty(strCommand.ToString().Trim()) Then

                    dt2 = SqlHelper.ExecuteDatatable(strCommand.ToString(), ConnectionString, 90)

                    If Not dt2 Is Nothing Then

                        If dt2.Rows.Count > 0 Then

                            ' Only the first row of the combined result is mapped; any further
                            ' matches from other tables are ignored.
                            Comprobante = GetComprobante(dt2.Rows(0))

                        End If
                    End If
                End If

            Else
                Throw New Exception(ERROR_INVALID_ARGUMENTS)
            End If


        Catch ex As Exception
            ' The original exception is not attached, so callers see only its message inside the
            ' ERROR_GETCOMPROBANTE text.
            Dim Message As String = String.Format(ERROR_GETCOMPROBANTE, ex.Message)
            Console.WriteLine(Message)
            Throw New Exception(Message)
        End Try

        Return Comprobante
    End Function

    ''' <summary>
    ''' Runs a single query, with no table list, by book id and document number. Template slots are
    ''' {0} BookId as passed, {1} "IdComprobante" and {2} Num_Doc with single quotes doubled.
    ''' Failures are rewrapped with ERROR_GETCOMPROBANTE.
    ''' </summary>
    Public Function GetComprobanteByBookIdNum_Doc(ByVal Num_Doc As String, ByVal BookId As String) As CLS_ComprobanteInfo
        Dim dt As DataTable
        Dim Comprobante As CLS_ComprobanteInfo = Nothing

        Try
            ' BookId is a String compared with the number 0, so it is converted at run time. A
            ' non-numeric BookId throws here and is rewrapped by the Catch. A value of zero or
            ' less, or a Nothing Num_Doc, throws ERROR_INVALID_ARGUMENTS.
            If Not Num_Doc Is Nothing AndAlso (BookId > 0) Then

                dt = SqlHelper.ExecuteDatatable(String.Format(SQL_COMPROBANTE_GET_BY_BOOK_ID_NUM_DOC, BookId, "IdComprobante", Num_Doc.Replace("'", "''")), ConnectionString, 90)


                If Not dt Is Nothing Then

                    If dt.Rows.Count > 0 Then

                        Comprobante = GetComprobante(dt.Rows(0))

                    End If
                End If

            Else
                Throw New Exception(ERROR_INVALID_ARGUMENTS)
            End If


        Catch ex As Exception
            Dim Message As String = String.Format(ERROR_GETCOMPROBANTE, ex.Message)
            Console.WriteLine(Message)
            Throw New Exception(Message)
        End Try

        Return Comprobante
    End Function


    ''' <summary>
    ''' Works like the two-argument serie and operation lookup, but limits the tables searched. The
    ''' table-name query takes MesesConsulta and the current period, and each per-table SELECT uses
    ''' SQL_COMPROBANTE_GET_BY_OPERATION_DATE.
    ''' </summary>
    Public Function GetComprobante(ByVal SerieName As String, ByVal OperationId As Integer, ByVal MesesConsulta As Integer) As CLS_ComprobanteInfo
        Dim strCommand As StringBuilder
        Dim dr As DataRow
        Dim dt, dt2 As DataTable
        Dim Comprobante As CLS_ComprobanteInfo = Nothing

        Try
            If Not SerieName Is Nothing AndAlso (OperationId > 0) Then

                Dim MesesSQL As String = SQL_SELECT_TABLE_ACTUAL_MES_PERIODO

                ' The current year and month come from the local clock, padded to four and two
                ' digits; month 3 gives "03". They fill SQL_SELECT_TABLE_ACTUAL_MES_PERIODO, whose
                ' text becomes the second slot after MesesConsulta. The same call can therefore
                ' search different tables after a month change.
                dt = SqlHelper.ExecuteDatatable(String.Format(SQL_SELECT_TABLE_NAMES_DATE, MesesConsulta, String.Format(MesesSQL, Now.Year.ToString("0000"), Now.Month.ToString("00"))), ConnectionString, 90)

                strCommand = New StringBuilder

                If Not dt Is Nothing Then

                    If dt.Rows.Count > 0 Then

                        For Each dr In dt.Rows
                            If Not String.IsNullOrEmpty(dr("tName").ToString()) Then
                                If Not String.IsNullOrEmpty(strCommand.ToString().Trim()) Then
                                    strCommand.AppendLine(SQL_UNION)
                                End If
                                ' Same slot layout as the two-argument version: field list, table
                                ' name, "Serie", escaped serie, "CId", OperationId.
                                strCommand.AppendLine(String.Format(SQL_COMPROBANTE_GET_BY_OPERATION_DATE, GetComprobanteFieldList(False), dr("tName").ToString().Trim(), "Serie", SerieName.Replace("'", "''"), "CId", OperationId))
                            End If
                        Next

                    End If
                End If

                ' No tables in the period means no second query and a Nothing result.
                If Not String.IsNullOrEmpty(strCommand.ToString().Trim()) Then

                    dt2 = SqlHelper.ExecuteDatatable(strCommand.ToString(), ConnectionString, 90)

                    If Not dt2 Is Nothing Then

                        If dt2.Rows.Count > 0 Then

                            Comprobante = GetComprobante(dt2.Rows(0))

                        End If
                    End If
                End If

            Else
                Throw New Exception(ERROR_INVALID_ARGUMENTS)
            End If


        Catch ex As Exception
            Dim Message As String = String.Format(ERROR_GETCOMPROBANTE, ex.Message)
            Console.WriteLine(Message)
            Throw New Exception(Message)
        End Try

        Return Comprobante
    End Function


    ''' <summary>
    ''' Searches every listed table by Serie and FolioNumber. Unlike the operation lookups, neither
    ''' ExecuteDatatable call passes 90 as a third argument, so SqlHelper's other overload is used.
    ''' Only SerieName is validated.
    ''' </summary>
    Public Function GetComprobanteBySerieFolio(ByVal SerieName As String, ByVal FolioNumber As String) As CLS_ComprobanteInfo
        Dim strCommand As StringBuilder
        Dim dr As DataRow
        Dim dt, dt2 As DataTable
        Dim Comprobante As CLS_ComprobanteInfo = Nothing

        Try
            If Not SerieName Is Nothing Then
                dt = SqlHelper.ExecuteDatatable(SQL_SELECT_TABLE_NAMES, ConnectionString)

                strCommand = New StringBuilder

                If Not dt Is Nothing Then

                    If dt.Rows.Count > 0 Then

                        For Each dr In dt.Rows
                            If Not String.IsNullOrEmpty(dr("tName").ToString()) Then
                                If Not String.IsNullOrEmpty(strCommand.ToString().Trim()) Then
                                    strCommand.AppendLine(SQL_UNION)
                                End If
                                ' If(FolioNumber, String.Empty) lets a Nothing folio match as an
                                ' empty string instead of throwing on Replace. Slot {4} is
                                ' "FolioNumber" and slot {5} is the folio with single quotes
                                ' doubled.
                                strCommand.AppendLine(String.Format(SQL_COMPROBANTE_GET_BY_SERIEFOLIO, GetComprobanteFieldList(False), dr("tName").ToString().Trim(), "Serie", SerieName.Replace("'", "''"), "FolioNumber", If(FolioNumber, String.Empty).Replace("'", "''")))
                            End If
                        Next

                    End If
                End If

                If Not String.IsNullOrEmpty(strCommand.ToString().Trim()) Then
                    dt2 = SqlHelper.ExecuteDatatable(strCommand.ToString(), ConnectionString)

                    If Not dt2 Is Nothing Then

                        If dt2.Rows.Count > 0 Then

                            ' As in the other union lookups, only the first returned row is
                            ' mapped.
                            Comprobante = GetComprobante(dt2.Rows(0))

                        End If
                    End If
                End If

            Else
                Throw New Exception(ERROR_INVALID_ARGUMENTS)
            End If

        Catch ex As Exception
            ' This lookup wraps failures with ERROR_GETCOMPROBANTE_BY_SERIEFOLIO rather than
            ' ERROR_GETCOMPROBANTE, so its messages can be told apart from the other lookups.
            Dim Message As String = String.Format(ERROR_GETCOMPROBANTE_BY_SERIEFOLIO, ex.Message)
            Console.WriteLine(Message)
            Throw New Exception(Message)
        End Try

        Return Comprobante
    End Function


#End Region

End Class

End Namespace

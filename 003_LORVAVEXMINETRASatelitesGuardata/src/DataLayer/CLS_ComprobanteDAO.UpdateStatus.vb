' Builds partial updates of a stored comprobante record and the text pieces used to query it. Each
' Update method turns chosen properties of a CLS_ComprobanteInfo into a list of column, value and
' field-type entries, then passes that list to Functions.UpdateinBook with the comprobante's book
' id, its Id and the class's ConnectionString, and returns whatever that call returns. The methods
' differ only in which columns they put in the list. A column left out of the list keeps its
' stored value, so optional columns are added only when the object holds a usable value.
' GetComprobanteFieldList produces the column list for queries, and a private helper joins a
' comprobante's key values into one pipe-delimited string.
Imports System.Data.SqlClient
Imports GalriTra.OS2.General.DataObject
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports System.Text
Namespace DataLayer


    Partial Public Class CLS_ComprobanteDAO
        Inherits CLS_BaseDataObject
#Region "Read methods"

#Region "Update methods"


        ''' <summary>
        ''' Marca el comprobante como cancelado en el registro de guardata e indica si fue cancelado localmente o no.
        ''' </summary>
        ''' <param name="ComprobanteInfo">Comprobante a actualizar</param>
        ''' <returns>El número de registros afectados</returns>
        Public Function UpdateStatusCancelado(ComprobanteInfo As CLS_ComprobanteInfo) As Integer
            ' Writes the full local-cancellation state every time, including CancelledOn even when
            ' IsCancelled is False. This differs from UpdateStatusComprobante, which skips the
            ' date unless the comprobante is cancelled.
            Try


                ' Each entry pairs a column constant with its value and the eBOOK field type that
                ' the update routine uses for that value.
                Dim lstFields As New List(Of CLS_FieldValues)

                With ComprobanteInfo
                    ' Booleans are stored as integer flags. IIf turns True into 1 and False into
                    ' 0, and the entry is typed Int to match.
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.IsCancelled, IIf(.IsCancelled, 1, 0), eBOOK.DataLayer.ModEnums.FieldType.Int))
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.CancelledOn, .CancelledOn, eBOOK.DataLayer.ModEnums.FieldType.Date))
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.SendToHub, IIf(.SendToHub, 1, 0), eBOOK.DataLayer.ModEnums.FieldType.Int))
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.IsCancelledInGuardata, IIf(.IsCancelledInGuardata, 1, 0), eBOOK.DataLayer.ModEnums.FieldType.Int))
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.PDFFile, .PDFFile, eBOOK.DataLayer.ModEnums.FieldType.VarChar))
                    ' The cancellation status enum is saved as its underlying integer, so the
                    ' stored number depends on the enum member's numeric value.
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.EstatusCancelacion, CInt(.EstatusCancelacion), eBOOK.DataLayer.ModEnums.FieldType.Int))
                    ' Only a positive PSECFDICAN is written. With 0 or a negative value the column
                    ' is left out, and the previously stored number is kept.
                    If .PSECFDICAN > 0 Then
                        lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.PSECFDICAN, .PSECFDICAN, eBOOK.DataLayer.ModEnums.FieldType.Int))
                    End If

                    ' An empty, whitespace-only or Nothing folio leaves the stored
                    ' FolioCancelacion unchanged instead of blanking it.
                    If Not String.IsNullOrWhiteSpace(.FolioCancelacion) Then
                        lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.FolioCancelacion, .FolioCancelacion, eBOOK.DataLayer.ModEnums.FieldType.VarChar))
                    End If


                End With

                ' The second argument, Nothing, and the record Id go straight through to
                ' UpdateinBook, and its integer result is returned to the caller unchanged.
                Return Functions.UpdateinBook(ComprobanteInfo.ComprobanteBookId, lstFields, Nothing, ComprobanteInfo.Id, ConnectionString)
            Catch ex As Exception
                ' Any failure while building the list or updating is passed on to the caller;
                ' nothing is swallowed here.
                Throw ex
            End Try


        End Function

        ''' <summary>
        ''' Actualiza los estatus de cancelación local y ante el SAT del comprobante en el registro de guardata.
        ''' </summary>
        ''' <param name="ComprobanteInfo">Comprobante a actualizar</param>
        ''' <returns>El número de registros afectados</returns>
        Public Function UpdateStatusComprobante(ComprobanteInfo As CLS_ComprobanteInfo) As Integer
            ' Updates local, SAT and Guardata cancellation flags together and always stamps the
            ' SAT refresh time. Date columns are written only when their matching flag is set.
            Try


                Dim lstFields As New List(Of CLS_FieldValues)

                With ComprobanteInfo
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.IsCancelled, IIf(.IsCancelled, 1, 0), eBOOK.DataLayer.ModEnums.FieldType.Int))
                    ' CancelledOn is sent only for a cancelled comprobante. When IsCancelled is
                    ' False the flag is reset to 0, but the old cancellation date stays in the
                    ' record.
                    If .IsCancelled Then
                        lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.CancelledOn, .CancelledOn, eBOOK.DataLayer.ModEnums.FieldType.Date))
                    End If
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.isCancelledSAT, IIf(.isCancelledSAT, 1, 0), eBOOK.DataLayer.ModEnums.FieldType.Int))
                    ' CancelledOnSAT works the same way: it is written only when isCancelledSAT is
                    ' True.
                    If (.isCancelledSAT) Then
                        lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.CancelledOnSAT, .CancelledOnSAT, eBOOK.DataLayer.ModEnums.FieldType.Date))
                    End If

                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.IsCancelledInGuardata, IIf(.IsCancelledInGuardata, 1, 0), eBOOK.DataLayer.ModEnums.FieldType.Int))
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.SendToHub, IIf(.SendToHub, 1, 0), eBOOK.DataLayer.ModEnums.FieldType.Int))

                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.PDFFile, .PDFFile, eBOOK.DataLayer.ModEnums.FieldType.VarChar))
                    ' The refresh time is the machine's current local time at the moment of the
                    ' call, not the object's FechaActualizacionSAT. This is the opposite of
                    ' UpdateStatusIni, which stores the object's value.
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.FechaActualizacionSAT, Now, eBOOK.DataLayer.ModEnums.FieldType.Date))
                    ' EstatusSAT is typed Text here, while folio and file name values use VarChar.
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.EstatusSAT, .EstatusSAT, eBOOK.DataLayer.ModEnums.FieldType.Text))
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.EstatusCancelacion, CInt(.EstatusCancelacion), eBOOK.DataLayer.ModEnums.FieldType.Int))
                    ' The same optional-column rules as in UpdateStatusCancelado apply to
                    ' PSECFDICAN and FolioCancelacion.
                    If .PSECFDICAN > 0 Then
                        lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.PSECFDICAN, .PSECFDICAN, eBOOK.DataLayer.ModEnums.FieldType.Int))
                    End If

                    If Not String.IsNullOrWhiteSpace(.FolioCancelacion) Then
                        lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.FolioCancelacion, .FolioCancelacion, eBOOK.DataLayer.ModEnums.FieldType.VarChar))
                    End If
                End With

                Return Functions.UpdateinBook(ComprobanteInfo.ComprobanteBookId, lstFields, Nothing, ComprobanteInfo.Id, ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try


        End Function


        ''' <summary>
        ''' Actualiza la fecha de actualización y el estatus SAT del comprobante en el registro de guardata.
        ''' </summary>
        ''' <param name="ComprobanteInfo">Comprobante a actualizar</param>
        ''' <returns>El número de registros afectados</returns>
        Public Function UpdateStatusIni(ComprobanteInfo As CLS_ComprobanteInfo) As Integer
            ' Writes only the two SAT refresh columns and leaves every cancellation and payment
            ' column untouched.
            Try


                Dim lstFields As New List(Of CLS_FieldValues)

                With ComprobanteInfo

                    ' Unlike UpdateStatusComprobante, the date comes from the object. The caller
                    ' must set FechaActualizacionSAT before calling, or the object's current value
                    ' for that property is stored as is.
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.FechaActualizacionSAT, .FechaActualizacionSAT, eBOOK.DataLayer.ModEnums.FieldType.Date))
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.EstatusSAT, .EstatusSAT, eBOOK.DataLayer.ModEnums.FieldType.Text))

                End With

                Return Functions.UpdateinBook(ComprobanteInfo.ComprobanteBookId, lstFields, Nothing, ComprobanteInfo.Id, ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try


        End Function


        ''' <summary>
        ''' Records the SAT cancellation result, the Guardata flag and the cancellation receipt. It
        ''' leaves the local IsCancelled, CancelledOn and SendToHub columns alone.
        ''' </summary>
        Public Function UpdateStatusCanceladoOnSATCFDI(ComprobanteInfo As CLS_ComprobanteInfo) As Integer
            ' Cut-off date for CancelledOnSAT. Any earlier value counts as "no date".
            Dim SinFecha As New Date(1753, 1, 1)
            Try


                Dim lstFields As New List(Of CLS_FieldValues)

                With ComprobanteInfo
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.isCancelledSAT, IIf(.isCancelledSAT, 1, 0), eBOOK.DataLayer.ModEnums.FieldType.Int))
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.IsCancelledInGuardata, IIf(.IsCancelledInGuardata, 1, 0), eBOOK.DataLayer.ModEnums.FieldType.Int))

                    ' The empty Then branch makes dates earlier than the cut-off skip the column.
                    ' For example, a Date never assigned holds year 1, which is earlier, so
                    ' CancelledOnSAT is not written. A later date is written as is.
                    If .CancelledOnSAT < SinFecha Then
                    Else
                        lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.CancelledOnSAT, .CancelledOnSAT, eBOOK.DataLayer.ModEnums.FieldType.Date))
                    End If

                    ' AcuseCancelado is always written, even when empty, so calling this method
                    ' replaces any stored receipt with the object's current value.
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.AcuseCancelado, .AcuseCancelado, eBOOK.DataLayer.ModEnums.FieldType.VarChar))
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.EstatusCancelacion, CInt(.EstatusCancelacion), eBOOK.DataLayer.ModEnums.FieldType.Int))
                    If .PSECFDICAN > 0 Then
                        lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.PSECFDICAN, .PSECFDICAN, eBOOK.DataLayer.ModEnums.FieldType.Int))
                    End If

                    If Not String.IsNullOrWhiteSpace(.FolioCancelacion) Then
                        lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.FolioCancelacion, .FolioCancelacion, eBOOK.DataLayer.ModEnums.FieldType.VarChar))
                    End If
                End With
                Return Functions.UpdateinBook(ComprobanteInfo.ComprobanteBookId, lstFields, Nothing, ComprobanteInfo.Id, ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try


        End Function
        ''' <summary>
        ''' Updates the scheduled and paid flags plus PaidOn. ProgramadoOn is not part of this
        ''' update, although it is read by the field list.
        ''' </summary>
        Public Function UpdateStatusPagado(ComprobanteInfo As CLS_ComprobanteInfo) As Integer
            Try

                Dim lstFields As New List(Of CLS_FieldValues)

                With ComprobanteInfo
                    ' Both flags are written as 1 or 0 on every call. Passing an object with
                    ' IsPaid False therefore clears a previously paid record.
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.IsProgramado, IIf(.IsProgramado, 1, 0), eBOOK.DataLayer.ModEnums.FieldType.Int))
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.IsPaid, IIf(.IsPaid, 1, 0), eBOOK.DataLayer.ModEnums.FieldType.Int))
                    ' PaidOn is written on every call, whatever IsPaid holds.
                    lstFields.Add(New CLS_FieldValues(CLS_ComprobanteFieldConstants.PaidOn, .PaidOn, eBOOK.DataLayer.ModEnums.FieldType.Date))

                End With

                Return Functions.UpdateinBook(ComprobanteInfo.ComprobanteBookId, lstFields, Nothing, ComprobanteInfo.Id, ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try


        End Function

#End Region

        ''' <summary>
        ''' Builds one pipe-delimited line from the comprobante's values. The line starts and ends
        ''' with "|", and the fields follow in this order: receptor RFC, series, number, approval
        ''' year and number, date and time, total, IVA, cancelled flag. The function has no declared
        ''' return type, so it returns the string as Object.
        ''' </summary>
        Private Function GetComprobanteCadenaOriginal(ComprobanteInfo As CLS_ComprobanteInfo)
            Dim sbDigestdString As New StringBuilder
            Try
                With ComprobanteInfo


                    ' Each field is preceded by "|". The final "|" after the cancelled flag closes
                    ' the line, so, for example, a line with nine fields holds ten pipes.
                    sbDigestdString.Append("|"c)
                    sbDigestdString.Append(.ReceptorRfc)
                    sbDigestdString.Append("|"c)
                    sbDigestdString.Append(.FolioSeries)
                    sbDigestdString.Append("|"c)
                    sbDigestdString.Append(.FolioNumber.ToString())
                    sbDigestdString.Append("|"c)
                    ' Approval year and approval number are written with no separator between
                    ' them. A year of 2 and number of 34 yield "234", which can't be split back
                    ' apart.
                    sbDigestdString.Append(.FolioApprovalYear.ToString())
                    sbDigestdString.Append(.FolioApprovalNumber.ToString())
                    sbDigestdString.Append("|"c)
                    ' The date is laid out as dd/MM/yyyy HH:mm:ss with zero padding. Day 5, month
                    ' 3, hour 9, minute 7 and second 0 become "05/03/…" and "09:07:00". Padding
                    ' the year to four digits only matters for years below 1000.
                    sbDigestdString.Append(.InvoiceDate.Day.ToString().PadLeft(2, "0"c))
                    sbDigestdString.Append("/"c)
                    sbDigestdString.Append(.InvoiceDate.Month.ToString().PadLeft(2, "0"c))
                    sbDigestdString.Append("/"c)
                    sbDigestdString.Append(.InvoiceDate.Year.ToString().PadLeft(4, "0"c))
                    sbDigestdString.Append(" "c)
                    ' Hour comes from DateTime.Hour, so it uses the 24-hour clock (0 to 23).
                    sbDigestdString.Append(.InvoiceDate.Hour.ToString().PadLeft(2, "0"c))
                    sbDigestdString.Append(":"c)
                    sbDigestdString.Append(.InvoiceDate.Minute.ToString().PadLeft(2, "0"c))
                    sbDigestdString.Append(":"c)
                    sbDigestdString.Append(.InvoiceDate.Second.ToString().PadLeft(2, "0"c))
                    sbDigestdString.Append("|"c)
                    ' "N" formats with the current culture's grouping and default decimal digits,
                    ' and commas are then removed. In a culture that groups with commas and uses
                    ' two decimals, 1,234.5 becomes "1,234.50" and then "1234.50".
                    sbDigestdString.Append(.Total.ToString("N").Replace(",", String.Empty))
                    sbDigestdString.Append("|"c)
                    sbDigestdString.Append(.Iva.ToString("N").Replace(",", String.Empty))
                    sbDigestdString.Append("|"c)
                    ' Boolean.ToString gives "True" or "False", not 1 or 0 as the update methods
                    ' store.
                    sbDigestdString.Append(.IsCancelled.ToString())
                    sbDigestdString.Append("|"c)

                End With
                ' If any property access fails, the exception is rethrown below and no partial
                ' string is returned.
                Return sbDigestdString.ToString()
            Catch ex As Exception
                Throw ex
            End Try

        End Function
        ''' <summary>
        ''' Obtiene la lista de campos para realizar queries relacionados con un comprobante.
        ''' </summary>
        Public Function GetComprobanteFieldList(Optional recibidas As Boolean = False) As String
            ' Each AppendLine adds one line that holds one to three column names from
            ' CLS_ComprobanteFieldConstants, in the order shown; the lines are joined with commas.
            Dim sbFieldList As New StringBuilder

            ' Column order here is the order of the columns in the final list. Code that reads
            ' results by position depends on it, so new columns are safest appended rather than
            ' inserted.
            sbFieldList.AppendLine(String.Format("{0}, {1}, {2}",
                                        CLS_ComprobanteFieldConstants.Id,
                                        CLS_ComprobanteFieldConstants.FechaEmision,
                                        CLS_ComprobanteFieldConstants.FechaRecepcion))

            sbFieldList.AppendLine(String.Format("{0}, {1}, {2}",
                                        CLS_ComprobanteFieldConstants.EmisorRfc,
                                        CLS_ComprobanteFieldConstants.EmisorNombre,
                                        CLS_ComprobanteFieldConstants.EmisorDomicilio))

            sbFieldList.AppendLine(String.Format("{0}, {1}, {2}",
                                        CLS_ComprobanteFieldConstants.ReceptorRfc,
                                        CLS_ComprobanteFieldConstants.ReceptorNombre,
                                        CLS_ComprobanteFieldConstants.ReceptorDomicilio))

            sbFieldList.AppendLine(String.Format("{0}, {1}, {2}",
                                        CLS_ComprobanteFieldConstants.FolioSerie,
                                        CLS_ComprobanteFieldConstants.FolioNumber,
                                        CLS_ComprobanteFieldConstants.FolioMoneda))

            sbFieldList.AppendLine(String.Format("{0}, {1}, {2}",
                                        CLS_ComprobanteFieldConstants.FolioFiscal,
                                        CLS_ComprobanteFieldConstants.FolioAprobacionAnio,
                                        CLS_ComprobanteFieldConstants.FolioAprobacionNumero))

            sbFieldList.AppendLine(String.Format("{0}, {1}, {2}",
                                        CLS_ComprobanteFieldConstants.TimbreFolioFiscal,
                                        CLS_ComprobanteFieldConstants.TimbreSatDigitalSign,
                                        CLS_ComprobanteFieldConstants.TimbreCfdDigitalSignature))

            sbFieldList.AppendLine(String.Format("{0}, {1}, {2}",
                                        CLS_ComprobanteFieldConstants.IsCancelled,
                                        CLS_ComprobanteFieldConstants.CancelledOn,
                                        CLS_ComprobanteFieldConstants.CadenaCancelada))

            sbFieldList.AppendLine(String.Format("{0}, {1}, {2}",
                                        CLS_ComprobanteFieldConstants.TimbreNoCertificadoSAT,
                                        CLS_ComprobanteFieldConstants.TimbreFechaTimbrado,
                                        CLS_ComprobanteFieldConstants.CadenaConstancia))

            sbFieldList.AppendLine(String.Format("{0}, {1}, {2}",
                                        CLS_ComprobanteFieldConstants.SubTotal,
                                        CLS_ComprobanteFieldConstants.Iva,
                                        CLS_ComprobanteFieldConstants.Total))

            ' Line with only two columns. Every line, whatever its width, ends up separated from
            ' the next by ", ".
            sbFieldList.AppendLine(String.Format("{0}, {1}",
                                        CLS_ComprobanteFieldConstants.isCancelledSAT,
                                        CLS_ComprobanteFieldConstants.CancelledOnSAT))

            sbFieldList.AppendLine(String.Format("{0}, {1}, {2}",
                                        CLS_ComprobanteFieldConstants.TotalImpuestosTrasladados,
                                        CLS_ComprobanteFieldConstants.TotalImpuestosRetenidos,
                                        CLS_ComprobanteFieldConstants.TipoCambio))

            sbFieldList.AppendLine(String.Format("{0}, {1}",
                                        CLS_ComprobanteFieldConstants.EstatusValido,
                                        CLS_ComprobanteFieldConstants.EstatusImportado))

            sbFieldList.AppendLine(String.Format("{0}, {1}, {2}",
                                        CLS_ComprobanteFieldConstants.IsProgramado,
                                        CLS_ComprobanteFieldConstants.IsPaid,
                                        CLS_ComprobanteFieldConstants.ProgramadoOn))

            ' Single-column lines such as this one add one column each. Their output is the same
            ' as if they were grouped three to a line.
            sbFieldList.AppendLine(String.Format("{0}",
                                        CLS_ComprobanteFieldConstants.PaidOn))

            sbFieldList.AppendLine(String.Format("{0}, {1}, {2}",
                                        CLS_ComprobanteFieldConstants.MetodoPago,
                                        CLS_ComprobanteFieldConstants.FormaPago,
                                        CLS_ComprobanteFieldConstants.CondicionesPago))

            sbFieldList.AppendLine(String.Format("{0}, {1}, {2}",
                                        CLS_ComprobanteFieldConstants.LugarExpedicion,
                                        CLS_ComprobanteFieldConstants.UsoCFDI,
                                        CLS_ComprobanteFieldConstants.Version))

            sbFieldList.AppendLine(String.Format("{0}",
                                            CLS_ComprobanteFieldConstants.IsCancelledInGuardata))

            sbFieldList.AppendLine(String.Format("{0}",
                                            CLS_ComprobanteFieldConstants.PDFFile))

            sbFieldList.AppendLine(String.Format("{0}",
                                            CLS_ComprobanteFieldConstants.Origen))

            sbFieldList.AppendLine(String.Format("{0}",
                                            CLS_ComprobanteFieldConstants.AcuseCancelado))

            sbFieldList.AppendLine(String.Format("{0}",
                                            CLS_ComprobanteFieldConstants.TienesControls))


            sbFieldList.AppendLine(String.Format("{0}",
                                           CLS_ComprobanteFieldConstants.Autorizado))
            sbFieldList.AppendLine(String.Format("{0}",
                                           CLS_ComprobanteFieldConstants.IEDUCPPRID))
            sbFieldList.AppendLine(String.Format("{0}",
                                           CLS_ComprobanteFieldConstants.IEDUCPESTUDID))

            ' For received comprobantes, three SAT status columns are added between IEDUCPESTUDID
            ' and Estatus. Every column after this point therefore shifts three places later when
            ' recibidas is True.
            If recibidas Then
                sbFieldList.AppendLine(String.Format("{0}",
                                           CLS_ComprobanteFieldConstants.FechaActualizacionSAT))
                sbFieldList.AppendLine(String.Format("{0}",
                                          CLS_ComprobanteFieldConstants.EstatusSAT))
                sbFieldList.AppendLine(String.Format("{0}",
                                            CLS_ComprobanteFieldConstants.ResultadoSAT))

            End If

            ' The columns from here to the end are always included, with or without recibidas.
            sbFieldList.AppendLine(String.Format("{0}",
                                     CLS_ComprobanteFieldConstants.Estatus))

            sbFieldList.AppendLine(String.Format("{0}",
                                       CLS_ComprobanteFieldConstants.ComprobantesDepende))

            sbFieldList.AppendLine(String.Format("{0}",
                                       CLS_ComprobanteFieldConstants.ComprobanteTipo))

            sbFieldList.AppendLine(String.Format("{0}",
                                       CLS_ComprobanteFieldConstants.EstatusCancelacion))

            sbFieldList.AppendLine(String.Format("{0}",
                                          CLS_ComprobanteFieldConstants.PSECFDICAN))
            sbFieldList.AppendLine(String.Format("{0}",
                                          CLS_ComprobanteFieldConstants.FolioCancelacion))

            sbFieldList.AppendLine(String.Format("{0}",
                                       CLS_ComprobanteFieldConstants.EstatusCancelacionDescripcion))
            sbFieldList.AppendLine(String.Format("{0}",
                                       CLS_ComprobanteFieldConstants.Verificado))

            ' TrimEnd drops the final line break, so no trailing separator is left. Replace then
            ' turns each remaining Environment.NewLine into ", ". For example, the lines "Id, A,
            ' B" and "C" become "Id, A, B, C".
            Return sbFieldList.ToString.TrimEnd.Replace(Environment.NewLine, ", ")
        End Function

#End Region

    End Class


End Namespace

Imports System.Text
Imports System.IO

Imports LORVAVEX.MINETRA.Satelites
Imports LORVAVEX.Utils
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer


Namespace BusinessLayer
    Partial Public Class CLS_ComprobanteBAL

        ''' <summary>
        ''' Each call replaces m_ComprobanteDAO with a new DAO, and later lookups in this class
        ''' reuse that instance.
        ''' </summary>
        Public Function GetCFDIsCanceladosPdtesSATTable() As DataTable
            Try
                m_ComprobanteDAO = New CLS_ComprobanteDAO With {.ConnectionString = Me.ConnectionString}
                Return m_ComprobanteDAO.GetCFDIsCanceladosPdtesSATTable
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Regresa una tabla con los comprobantes
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetComprobantesTables() As DataTable
            Try
                m_ComprobanteDAO = New CLS_ComprobanteDAO With {.ConnectionString = Me.ConnectionString}
                Return m_ComprobanteDAO.GetComprobantesTables
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Regresa una tabla con la todos los comprobantes del libro actual
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetAllComprobantesTable() As DataTable
            Try
                ' Uses the stored DAO without creating one, so a method that assigns
                ' m_ComprobanteDAO must run first on this instance.
                Return m_ComprobanteDAO.GetAllComprobantesTable
            Catch ex As Exception
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Regresa los comprobantes recientes
        ''' </summary>
        ''' <param name="initialDate"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetComprobantesbyInitialDate(ByVal initialDate As DateTime) As DataTable
            Try
                m_ComprobanteDAO = New CLS_ComprobanteDAO With {.ConnectionString = Me.ConnectionString}
                Return m_ComprobanteDAO.GetComprobantesbyFecha(initialDate)
            Catch ex As Exception
                Throw (ex)
            End Try
        End Function
        ''' <summary>
        ''' REGRESA UN COMPROBANTE EN BASE A UN COMPROBANTE PARCIAL
        ''' </summary>
        ''' <param name="ComprobanteInfo"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetComprobante(ByVal ComprobanteInfo As CLS_ComprobanteInfo) As CLS_ComprobanteInfo
            ' Like the other lookups below, this relies on m_ComprobanteDAO having been assigned
            ' earlier on this instance.
            Return (m_ComprobanteDAO.GetComprobante(ComprobanteInfo))
        End Function

        ''' <summary>
        ''' GETS A COMPROVANTE IN REFERENCE WITH A SERIE OR BOOK AND A OPERATIONID
        ''' </summary>
        ''' <param name="SerieName">is a serie in SAT Format</param>
        ''' <param name="OperationId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetComprobante(ByVal SerieName As String, ByVal OperationId As Integer) As CLS_ComprobanteInfo
            Return (m_ComprobanteDAO.GetComprobante(SerieName, OperationId))
        End Function


        ''' <summary>
        ''' Retorna un comprobante y los items en base al Num_Doc y Book_ID
        ''' </summary>
        ''' <param name="Num_Doc"></param>
        ''' <param name="BookId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetComprobanteByBookIdNum_Doc(ByVal Num_Doc As String, ByVal BookId As String) As CLS_ComprobanteInfo
            Return (m_ComprobanteDAO.GetComprobanteByBookIdNum_Doc(Num_Doc, BookId))
        End Function
        Public Function GetComprobante(ByVal SerieName As String, ByVal OperationId As Integer, ByVal MesesConsulta As Integer) As CLS_ComprobanteInfo
            Return (m_ComprobanteDAO.GetComprobante(SerieName, OperationId, MesesConsulta))
        End Function

        ''' <summary>
        ''' Returns a Comprobante based on its SerieName and Folio
        ''' </summary>
        ''' <param name="SerieName">Consider NULO StringVariable value when SerieName does not contain a value</param>
        ''' <param name="FolioNumber"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetComprobanteBySerieFolio(ByVal SerieName As String, ByVal FolioNumber As String) As CLS_ComprobanteInfo
            Return (m_ComprobanteDAO.GetComprobanteBySerieFolio(SerieName, FolioNumber))
        End Function

        ''' <summary>
        ''' Returns a Comprobante based on its UUID
        ''' </summary>
        ''' <param name="UUID">String value that represent the UUID refering to the comprobante to search</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetComprobanteByUUID(ByVal UUID As String) As CLS_ComprobanteInfo
            Return (m_ComprobanteDAO.GetComprobanteByUUID(UUID))
        End Function

        ''' <summary>
        ''' Returns a Comprobante based on its Number Control
        ''' </summary>
        ''' <param name="SerieName">Consider NULO StringVariable value when SerieName does not contain a value</param>
        ''' <param name="NoControl">String value that represent the operation id refering to the comprobante to search</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetComprobanteByNoControl(ByVal SerieName As String, ByVal NoControl As String) As CLS_ComprobanteInfo
            Return (m_ComprobanteDAO.GetComprobanteByNoControl(SerieName, NoControl))
        End Function

        ''' <summary>
        ''' Returns a Comprobante based on its SerieName, Folio and InvoiceDate
        ''' </summary>
        ''' <param name="SerieName">Consider NULO StringVariable value when SerieName does not contain a value</param>
        ''' <param name="FolioNumber"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetComprobanteBySerieFolioFecha(ByVal SerieName As String, ByVal FolioNumber As String, ByVal Fecha As Date) As CLS_ComprobanteInfo
            Return (m_ComprobanteDAO.GetComprobanteBySerieFolioFecha(SerieName, FolioNumber, Fecha))
        End Function

        ''' <summary>
        ''' Retorna un comprobante basado en su UUID y la fecha del comprobante
        ''' </summary>
        ''' <param name="UUID">Son los 32 caracteres del UUID</param>
        ''' <param name="Fecha">La fecha es la fecha inicial y final de vigencia del CSD con el que se realizo el timbrado</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetComprobanteByUuidFecha(ByVal UUID As String, ByVal Fecha As Date) As CLS_ComprobanteInfo
            Return (m_ComprobanteDAO.GetComprobanteByUuidFecha(UUID, Fecha))
        End Function

        ''' <summary>
        ''' Returns a Operation Document based on its UUID
        ''' </summary>
        ''' <param name="UUID">String value that represent the UUID refering to the comprobante to search</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetComprobante(ByVal UUID As String) As CLS_ComprobanteInfo
            Return (m_ComprobanteDAO.GetComprobante(UUID))
        End Function

        ''' <summary>
        ''' Returns a Operation Document based on its Operation Id
        ''' </summary>
        ''' <param name="OpId">String value that represent the operation id refering to the comprobante to search</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetComprobanteByOpId(ByVal OpId As String) As CLS_ComprobanteInfo
            Return (m_ComprobanteDAO.GetComprobantebyOPID(OpId))
        End Function

        ''' <summary>
        ''' Returns a table with notas de venta from DB just like stated filters
        ''' </summary>
        ''' <param name="filtro"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetNotaVenta(ByVal filtro As String) As DataTable
            Return m_ComprobanteDAO.GetNotaVenta(filtro)
        End Function

        ''' <summary>
        ''' Returns a Operation Document based on its UUID
        ''' </summary>
        ''' <param name="UUID">String value that represent the UUID refering to the comprobante to search</param>
        ''' <param name="BookName">Consider NULO StringVariable value when BookName does not contain a value</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetComprobante(ByVal UUID As String, ByVal BookName As String) As CLS_ComprobanteInfo
            Return (m_ComprobanteDAO.GetComprobante(UUID, BookName))
        End Function

        ''' <summary>
        ''' Fills placeholders in StringVariable with values from the first row of each table. A
        ''' null dataset, or one with no tables, returns the text unchanged.
        ''' </summary>
        Public Function ReplaceVariables(ByVal dsInvoiceData As DataSet, ByVal StringVariable As String) As String
            Try

                If (dsInvoiceData IsNot Nothing AndAlso dsInvoiceData.Tables.Count > 0) Then

                    ' Tables are visited in collection order, and each replacement works on the
                    ' text left by the one before. A value that itself contains a later table's
                    ' placeholder will be replaced again in a later pass.
                    For Each datatableRecord As DataTable In dsInvoiceData.Tables

                        Dim currentDatatable As DataTable = datatableRecord

                        For Each currentColumn As DataColumn In currentDatatable.Columns

                            ' Tables with no rows contribute nothing, so their placeholders stay
                            ' in the text as written.
                            If (currentDatatable IsNot Nothing AndAlso currentDatatable.Rows.Count > 0) Then

                                ' The placeholder is built from the table name and the column
                                ' name, so two tables may share a column name without clashing.
                                Dim GetVariable As String = String.Format(s.a(538305661), currentDatatable.TableName, currentColumn.ColumnName)
                                ' Only row 0 is read, and any further rows are ignored.
                                ' DBNull.ToString() gives an empty string, so null fields erase
                                ' their placeholder.
                                Dim GetValue As String = currentDatatable.Rows(0)(currentColumn.ColumnName).ToString()

                                StringVariable = StringVariable.Replace(GetVariable.Trim, GetValue)

                            End If

                        Next

                    Next
                End If

                Return StringVariable


            Catch ex As Exception
                ' Callers receive a plain Exception that carries only the original message text.
                Dim MensajeRetorno As String = String.Format(s.a(538305645), ex.Message)
                Console.WriteLine(MensajeRetorno)
                Throw New Exception(MensajeRetorno)
            End Try

        End Function

        ''' <summary>
        ''' Removes fixed substrings one after another. Each Replace runs on the result of the
        ''' previous one, so the order matters when one removed string can form from the pieces left
        ''' by another. A null FileName ends in the wrapped exception below.
        ''' </summary>
        Public Function DeleteCharactersFromFile(ByVal FileName As String) As String

            Try

                FileName = FileName.Replace(s.a(538305722), String.Empty)
                FileName = FileName.Replace(s.a(538299899), String.Empty)
                FileName = FileName.Replace(s.a(538305714), String.Empty)
                FileName = FileName.Replace(s.a(538305706), String.Empty)
                FileName = FileName.Replace(s.a(538305698), String.Empty)

                FileName = FileName.Replace(s.a(538305754), String.Empty)
                FileName = FileName.Replace(s.a(538299879), String.Empty)
                FileName = FileName.Replace(s.a(538305746), String.Empty)
                FileName = FileName.Replace(s.a(538305738), String.Empty)
                FileName = FileName.Replace(s.a(538305730), String.Empty)

                FileName = FileName.Replace(s.a(538305786), String.Empty)
                FileName = FileName.Replace(s.a(538305778), String.Empty)
                FileName = FileName.Replace(s.a(538305770), String.Empty)
                FileName = FileName.Replace(s.a(538305762), String.Empty)
                FileName = FileName.Replace(s.a(538311450), String.Empty)


                Return FileName

            Catch ex As Exception

                Dim MensajeRetorno As String = String.Format(s.a(538305645), ex.Message)
                Console.WriteLine(MensajeRetorno)
                Throw New Exception(MensajeRetorno)

            End Try

        End Function

        ''' <summary>
        ''' Writes one pipe-delimited line per row and returns the writer already closed, so the
        ''' returned object cannot be written to.
        ''' </summary>
        Public Function CreateMonthlySatReport(ByVal Data As DataTable, ByVal FileName As String, ByVal anio As Integer, ByVal mes As Integer) As StreamWriter
            Dim oWrite As StreamWriter = Nothing
            Try
                ' Opening by path creates the file, or overwrites an existing one.
                oWrite = New StreamWriter(FileName)

                'Ordenamos la información
                Data.DefaultView.Sort = s.a(538311442)

                'Recorremos los datos para crear el detalle de registros
                For Each drv As DataRowView In Data.DefaultView

                    Dim linea1 As StringBuilder = New StringBuilder()
                    Dim linea2 As StringBuilder = New StringBuilder()
                    Dim linea3 As StringBuilder = New StringBuilder()
                    Dim linea4 As StringBuilder = New StringBuilder()

                    ' The date column is cast with CType, so a DBNull or non-date value there
                    ' throws and stops the report.
                    Dim rfc As String = ParseRfcString(drv(s.a(538311472)).ToString().Trim())
                    Dim fecha As Date = CType(drv(s.a(538311458)), Date)
                    linea3.Append("|"c)
                    linea3.Append(rfc)
                    linea3.Append("|"c)
                    linea3.Append(drv(s.a(538311508)).ToString())
                    linea3.Append("|"c)
                    linea3.Append(drv(s.a(538311494)).ToString())
                    linea3.Append("|"c)
                    linea3.Append(drv(s.a(538311528)).ToString())
                    linea3.Append(drv(s.a(538311568)).ToString())
                    linea3.Append("|"c)
                    ' Produces dd/MM/yyyy HH:mm:ss using the 24-hour Hour value. For example, 5
                    ' March 2021 at 9:07:03 PM becomes "05/03/2021 21:07:03".
                    linea1.Append(drv(s.a(538311458)).Day.ToString().PadLeft(2, "0"c))
                    linea1.Append("/"c)
                    linea1.Append(drv(s.a(538311458)).Month.ToString().PadLeft(2, "0"c))
                    linea1.Append("/"c)
                    linea1.Append(drv(s.a(538311458)).Year.ToString().PadLeft(4, "0"c))

                    linea1.Append(" "c)
                    linea1.Append(drv(s.a(538311458)).Hour.ToString().PadLeft(2, "0"c))
                    linea1.Append(":"c)
                    linea1.Append(drv(s.a(538311458)).Minute.ToString().PadLeft(2, "0"c))
                    linea1.Append(":"c)
                    linea1.Append(drv(s.a(538311458)).Second.ToString().PadLeft(2, "0"c))
                    linea4.Append("|"c)
                    linea4.Append(Format(drv(s.a(538311664)), s.a(538299546)))
                    linea4.Append("|"c)
                    linea4.Append(Format(drv(s.a(538311660)), s.a(538299546)))
                    linea4.Append("|"c)
                    linea2.Append("|"c)

                    ' A Date compared with Nothing is DateTime.MinValue. Such rows, and rows
                    ' before 2010, get only the opening "|" in linea2 and no type, UUID or related
                    ' folios.
                    If (fecha <> Nothing) Then
                        Dim UUID As String

                        If (fecha.Year >= 2010) Then
                            ' The same substitution is applied to the UUID and to both related
                            ' folios, so all three fields come out in the same form.
                            UUID = Replace(drv(s.a(538311654)).ToString(), s.a(538305746), s.a(538305714))

                            Dim folioFiscalRelionado As String = Replace(drv(s.a(538311190)).ToString(), s.a(538305746), s.a(538305714))
                            Dim folioFiscalSusitituto As String = Replace(drv(s.a(538311227)).ToString(), s.a(538305746), s.a(538305714))

                            ' Looks up the type catalog once for every report row. The column
                            ' value must convert with CInt, or the report aborts.
                            linea2.Append(GetClaveTipoComprobante(drv(s.a(538311222)).ToString()))
                            linea2.Append("|"c)
                            linea2.Append(UUID)
                            linea2.Append("|"c)
                            linea2.Append(folioFiscalRelionado)
                            linea2.Append("|"c)
                            linea2.Append(folioFiscalSusitituto)
                            linea2.Append("|"c)
                        End If
                    End If

                    Dim linea As String

                    ' A DBNull in the flag column is treated the same as False and takes the Else
                    ' branch.
                    If Not IsDBNull(drv(s.a(538311258))) AndAlso drv(s.a(538311258)) Then

                        ' Field order in the line is linea3, then the date, then the amounts, the
                        ' flag marker and the CFDI detail. linea3 and linea4 bring their own
                        ' delimiters.
                        linea = linea3.ToString() & linea1.ToString() & linea4.ToString() & s.a(538296987) & linea2.ToString()

                    Else

                        linea = linea3.ToString() & linea1.ToString() & linea4.ToString() & s.a(538298968) & linea2.ToString()

                    End If

                    oWrite.WriteLine(linea)

                Next

                oWrite.Close()
                Return oWrite

            Catch ex As Exception
                If oWrite IsNot Nothing Then oWrite.Close()
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Guarda un documento Electronico de Impuestos Federales
        ''' </summary>
        ''' <param name="ComprobanteInfo"></param>
        ''' <param name="XmlFileName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function SaveToFile(ByVal ComprobanteInfo As CLS_ComprobanteInfo, ByVal XmlFileName As String) As Integer

            Dim xmlDoc As Xml.XmlDocument
            Dim currentPosition As Integer

            Try

                xmlDoc = New Xml.XmlDocument

                ' Finds the start marker inside the stored XML.
                currentPosition = ComprobanteInfo.CFDXML.IndexOf(s.a(538305730))

                ' Text before the marker is cut off only when the marker is found past position 0.
                ' If it is missing (-1) or already first, the string is loaded as it is.
                If currentPosition > 0 Then
                    ' This overwrites CFDXML on the caller's object, so the trimmed text stays on
                    ' ComprobanteInfo after the save.
                    ComprobanteInfo.CFDXML = ComprobanteInfo.CFDXML.Substring(currentPosition, ComprobanteInfo.CFDXML.Length - currentPosition)
                End If

                xmlDoc.LoadXml(ComprobanteInfo.CFDXML)
                ' A fixed suffix is appended, so XmlFileName should be passed without an
                ' extension. Save overwrites an existing file.
                xmlDoc.Save(XmlFileName & s.a(538311244))

            Catch ex As Exception
                Throw ex
            End Try

        End Function


        ''' <summary>
        ''' guarda el acuse de cancelacion de un CFDI cancelado
        ''' </summary>
        ''' <param name="ComprobanteInfo"></param>
        ''' <param name="XmlAcuseName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function SaveAcuseCancelacionToFile(ByVal ComprobanteInfo As CLS_ComprobanteInfo, ByVal XmlAcuseName As String) As Integer

            Dim xmlDoc As Xml.XmlDocument
            Dim currentPosition As Integer

            Try

                xmlDoc = New Xml.XmlDocument

                ' Uses the same marker and trimming rule as SaveToFile.
                currentPosition = ComprobanteInfo.AcuseCancelado.IndexOf(s.a(538305730))

                If currentPosition > 0 Then
                    ' AcuseCancelado is replaced on the caller's object, just as CFDXML is in
                    ' SaveToFile.
                    ComprobanteInfo.AcuseCancelado = _
                         ComprobanteInfo.AcuseCancelado.Substring(currentPosition, ComprobanteInfo.AcuseCancelado.Length - currentPosition)
                End If

                xmlDoc.LoadXml(ComprobanteInfo.AcuseCancelado)
                ' Gets the same suffix as the invoice XML, so XmlAcuseName must differ from the
                ' invoice file name, or the receipt will overwrite the invoice.
                xmlDoc.Save(XmlAcuseName & s.a(538311244))

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Private Function GetClaveTipoComprobante(ByVal tipoComprobante As String) As String
            Dim catTipoComprobanteDAL = New CLS_TipoComprobanteBAL()
            Dim tipoComprobanteInfo As CLS_TipoComprobanteInfo
            Dim tipoComprobante1 As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.TypeCFD

            ' A non-numeric tipoComprobante makes CInt throw here.
            tipoComprobanteInfo = catTipoComprobanteDAL.GetTipoComprobante(CInt(tipoComprobante))
            tipoComprobante1 = tipoComprobanteInfo.TipoCfd
            Select Case tipoComprobante1
                Case s.a(538298968)
                    Return s.a(538304367)
                Case s.a(538311289)
                    Return s.a(538296463)
                Case s.a(538311281)
                    Return s.a(538311273)
                ' Any type not listed maps to the same key as the first case.
                Case Else
                    Return s.a(538304367)
            End Select
        End Function
    End Class
End Namespace

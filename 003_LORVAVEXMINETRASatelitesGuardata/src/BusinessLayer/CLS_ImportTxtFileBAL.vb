' Turns pipe-delimited text exports into lists of CLS_gMaestraInfo records, then archives each
' source file into a dated folder. Each import method opens the file and splits every line on "|".
' It checks the field count and maps fixed positions to record properties through GetStringValue,
' GetDecimalValue and ParseDate, which turn any conversion failure into an exception that aborts
' the whole file. Only after every line has been read does a method close the reader and move the
' file under ProcessedPath\yyyy-MM-dd, so a failed import leaves the file where it was. The import
' methods keep no state between calls.
Imports System.IO
Imports System.Text
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace BusinessLayer
''' <summary>
''' Each import call is independent: it builds a fresh result list and reads the file named in its
''' arguments.
''' </summary>
Public Class CLS_ImportTxtFileBAL
#Region "Properties"
    Private _ConnectionString As String
    Public Property ConnectionString() As String
        Get
            Return Me._ConnectionString
        End Get
        Set(ByVal value As String)
            Me._ConnectionString = value
        End Set
    End Property
#End Region
    Public Sub New()
        ' When the configured value is blank, ConnectionString stays Nothing until a caller
        ' assigns it through the property.
        If Not String.IsNullOrWhiteSpace(CONFIG.SystemConnectionString) Then ConnectionString = CONFIG.SystemConnectionString
    End Sub
#Region "Methods"
#Region "Import ListOFF"
    ''' <summary>
    ''' Imports rows of at least 24 fields, keeping only lines whose version field is 3.2 or 3.3,
    ''' and archives the file once all lines parse.
    ''' </summary>
    Public Function ImportTxtFile(ByVal FilePath As String, ByVal ProcessedPath As String, ByVal ErrorPath As String) As List(Of CLS_gMaestraInfo)
        Dim Result As New List(Of CLS_gMaestraInfo)
        Dim LineString As String
        Dim ArrayString As String()
        Dim _file As FileInfo
        ' An empty FilePath, or a path to a file that does not exist, returns the empty list
        ' without raising anything.
        If Not String.IsNullOrEmpty(FilePath) Then
            _file = New FileInfo(FilePath)
            Dim NewFilePath As String = _file.FullName
            Dim _reader As StreamReader = Nothing
            Try
                If File.Exists(FilePath) Then
                    _reader = New StreamReader(NewFilePath, Encoding.Default)

                    If Not _reader Is Nothing Then
                        While Not _reader.EndOfStream
                            LineString = _reader.ReadLine()
                            If Not LineString Is Nothing Then
                                ArrayString = LineString.Split(CChar("|"))
                                ' The "- 2" accounts for the empty elements produced by the
                                ' leading and trailing "|". A line "|3.3|I|...|" with 24 fields
                                ' splits into 26 elements, the minimum accepted. A blank line
                                ' splits into 1 element, fails here and aborts the file.
                                If ArrayString.Length - 2 >= 24 Then
                                    ' Lines with any other version are skipped silently, whereas a
                                    ' short line throws and stops the whole import.
                                    If ArrayString(1) = "3.2" Or ArrayString(1) = "3.3" Then
                                        Dim CFDRow As New CLS_gMaestraInfo
                                        CFDRow.Version = GetStringValue(ArrayString, 1)
                                        CFDRow.TipoComprobante = GetStringValue(ArrayString, 2)
                                        CFDRow.Folio = GetStringValue(ArrayString, 3)
                                        CFDRow.Serie = GetStringValue(ArrayString, 4)
                                        CFDRow.uuid = GetStringValue(ArrayString, 5)
                                        CFDRow.Origen = GetStringValue(ArrayString, 6)
                                        ' ParseDate accepts only yyyy-MM-dd or
                                        ' yyyy-MM-ddTHH:mm:ss, so a date in any other layout
                                        ' aborts the file just like a short line does.
                                        CFDRow.FechaTimbrado = ParseDate(GetStringValue(ArrayString, 7))
                                        CFDRow.RazonSocialEmisor = GetStringValue(ArrayString, 8)
                                        CFDRow.RazonSocialReceptor = GetStringValue(ArrayString, 9)
                                        CFDRow.RFCEmisor = GetStringValue(ArrayString, 10)
                                        CFDRow.RFCReceptor = GetStringValue(ArrayString, 11)
                                        CFDRow.FechaFacturacion = ParseDate(GetStringValue(ArrayString, 12))
                                        CFDRow.FormaDePago = GetStringValue(ArrayString, 13)
                                        CFDRow.MetodoDePago = GetStringValue(ArrayString, 14)
                                        CFDRow.Moneda = GetStringValue(ArrayString, 15)
                                        ' GetDecimalValue strips "$" and turns a blank field into
                                        ' 0, so only non-numeric text makes these fields fail.
                                        CFDRow.TipoDeCambio = GetDecimalValue(ArrayString, 16)
                                        CFDRow.Subtotal = GetDecimalValue(ArrayString, 17)
                                        CFDRow.Iva = GetDecimalValue(ArrayString, 18)
                                        CFDRow.Total = GetDecimalValue(ArrayString, 19)
                                        CFDRow.Cancelado = GetDecimalValue(ArrayString, 20)
                                        CFDRow.ClaveNomina = GetStringValue(ArrayString, 21)
                                        CFDRow.TipoNomina = GetStringValue(ArrayString, 22)
                                        CFDRow.PeriodicidadPago = GetStringValue(ArrayString, 23)

                                        Result.Add(CFDRow)
                                    End If
                                Else
                                    ' This is caught below and rethrown, so the caller gets no
                                    ' partial list and the file is not moved, leaving it in place
                                    ' for another attempt.
                                    Throw New Exception("El formato del archivo especificado no es correcto.")
                                End If
                            End If
                        End While

                        ' The reader must release the file before File.Move can relocate it; the
                        ' second Close in Finally is harmless on an already-closed reader.
                        _reader.Close()

                        ' The archive folder is ProcessedPath plus a backslash and today's date,
                        ' so files imported on the same day share one folder.
                        ProcessedPath += String.Format("\{0}", Format(Now, "yyyy-MM-dd"))

                        If (Not Directory.Exists(ProcessedPath)) Then
                            Directory.CreateDirectory(ProcessedPath)
                        End If

                        Dim FinalProcessedPath As String = Path.Combine(ProcessedPath, _file.Name)

                        ' File.Move throws when the destination exists, so an earlier archived
                        ' file with the same name is deleted and replaced.
                        If File.Exists(FinalProcessedPath) Then File.Delete(FinalProcessedPath)

                        File.Move(NewFilePath, FinalProcessedPath)
                    End If
                End If
            Catch ex As Exception
                ' Only the message survives; the original exception type and stack trace are not
                ' carried into the new exception.
                Throw New Exception(ex.Message)
            Finally
                ' Runs on both success and failure, so a line that throws mid-file still releases
                ' the file handle.
                If Not _reader Is Nothing Then
                    _reader.Close()
                    _reader.Dispose()
                    _reader = Nothing
                End If
            End Try
        End If
        Return Result
    End Function
    ''' <summary>
    ''' Same flow as ImportTxtFile, but each line must carry 26 fields, adding Descuento from field
    ''' 25 and a discount note from field 26.
    ''' </summary>
    Public Function ImportTxtFile2(ByVal FilePath As String, ByVal ProcessedPath As String, ByVal ErrorPath As String) As List(Of CLS_gMaestraInfo)
        Dim Result As New List(Of CLS_gMaestraInfo)
        Dim LineString As String
        Dim ArrayString As String()
        Dim _file As FileInfo
        If Not String.IsNullOrEmpty(FilePath) Then
            _file = New FileInfo(FilePath)
            Dim NewFilePath As String = _file.FullName
            Dim _reader As StreamReader = Nothing
            Try
                If File.Exists(FilePath) Then
                    _reader = New StreamReader(NewFilePath, Encoding.Default)

                    If Not _reader Is Nothing Then
                        While Not _reader.EndOfStream
                            LineString = _reader.ReadLine()

                            If Not LineString Is Nothing Then
                                ArrayString = LineString.Split(CChar("|"))


                                ' Fields 1 to 26 between the leading and trailing "|" (28
                                ' elements), as index 26 is read below. Index 24 is never read.
                                If ArrayString.Length - 2 >= 26 Then
                                    If ArrayString(1) = "3.2" Or ArrayString(1) = "3.3" Then
                                        Dim CFDRow As New CLS_gMaestraInfo
                                        CFDRow.Version = GetStringValue(ArrayString, 1)
                                        CFDRow.TipoComprobante = GetStringValue(ArrayString, 2)
                                        CFDRow.Folio = GetStringValue(ArrayString, 3)
                                        CFDRow.Serie = GetStringValue(ArrayString, 4)
                                        CFDRow.uuid = GetStringValue(ArrayString, 5)
                                        CFDRow.Origen = GetStringValue(ArrayString, 6)
                                        CFDRow.FechaTimbrado = ParseDate(GetStringValue(ArrayString, 7))
                                        CFDRow.RazonSocialEmisor = GetStringValue(ArrayString, 8)
                                        CFDRow.RazonSocialReceptor = GetStringValue(ArrayString, 9)
                                        CFDRow.RFCEmisor = GetStringValue(ArrayString, 10)
                                        CFDRow.RFCReceptor = GetStringValue(ArrayString, 11)
                                        CFDRow.FechaFacturacion = ParseDate(GetStringValue(ArrayString, 12))
                                        CFDRow.FormaDePago = GetStringValue(ArrayString, 13)
                                        CFDRow.MetodoDePago = GetStringValue(ArrayString, 14)
                                        CFDRow.Moneda = GetStringValue(ArrayString, 15)
                                        CFDRow.TipoDeCambio = GetDecimalValue(ArrayString, 16)
                                        CFDRow.Subtotal = GetDecimalValue(ArrayString, 17)
                                        CFDRow.Iva = GetDecimalValue(ArrayString, 18)
                                        CFDRow.Total = GetDecimalValue(ArrayString, 19)
                                        CFDRow.Cancelado = GetDecimalValue(ArrayString, 20)
                                        CFDRow.ClaveNomina = GetStringValue(ArrayString, 21)
                                        CFDRow.TipoNomina = GetStringValue(ArrayString, 22)
                                        CFDRow.PeriodicidadPago = GetStringValue(ArrayString, 23)
                                        CFDRow.Descuento = GetDecimalValue(ArrayString, 25)
                                        ' The amount is formatted with the current culture. For
                                        ' example, field 26 holding "120.5" becomes Observaciones1
                                        ' "Descuentos: 120.5" under a culture that uses a dot for
                                        ' decimals.
                                        CFDRow.Observaciones1 = String.Format("Descuentos: {0}", GetDecimalValue(ArrayString, 26))

                                        Result.Add(CFDRow)
                                    End If
                                Else
                                    Throw New Exception("El formato del archivo especificado no es correcto.")
                                End If
                            End If
                        End While

                        ' Closing here, before the move, is what frees the file for File.Move in
                        ' this method.
                        _reader.Close()

                        ProcessedPath += String.Format("\{0}", Format(Now, "yyyy-MM-dd"))

                        If (Not Directory.Exists(ProcessedPath)) Then
                            Directory.CreateDirectory(ProcessedPath)
                        End If

                        Dim FinalProcessedPath As String = Path.Combine(ProcessedPath, _file.Name)

                        If File.Exists(FinalProcessedPath) Then File.Delete(FinalProcessedPath)

                        ' Runs only after every line parsed, so a failed import leaves the source
                        ' file untouched.
                        File.Move(NewFilePath, FinalProcessedPath)
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End If
        Return Result
    End Function
    ''' <summary>
    ''' Reads cancellation lines of the form "|uuid|amount|rfc|date|" and needs at least 6 split
    ''' elements. Unlike the other importers, it has no version filter, so every non-null line
    ''' becomes a record.
    ''' </summary>
    Public Function ImportTxtFileCancelUUIS(ByVal FilePath As String, ByVal ProcessedPath As String, ByVal ErrorPath As String) As List(Of CLS_gMaestraInfo)
        Dim Result As New List(Of CLS_gMaestraInfo)
        Dim LineString As String
        Dim ArrayString As String()
        Dim _file As FileInfo
        If Not String.IsNullOrEmpty(FilePath) Then
            _file = New FileInfo(FilePath)
            Dim NewFilePath As String = _file.FullName
            Dim _reader As StreamReader = Nothing
            Try
                If File.Exists(FilePath) Then
                    _reader = New StreamReader(NewFilePath, Encoding.Default)
                    If Not _reader Is Nothing Then
                        While Not _reader.EndOfStream
                            LineString = _reader.ReadLine()

                            If Not LineString Is Nothing Then
                                ArrayString = LineString.Split(CChar("|"))
                                ' Uses the same "- 2" count as the other importers: 4 fields
                                ' between the outer pipes is the minimum, and a blank line throws.
                                If (ArrayString.Length - 2) < 4 Then Throw New Exception("El formato del archivo especificado no es correcto.")
                                Dim val = GetStringValue(ArrayString, 1)

                                Dim CFDRow As New CLS_gMaestraInfo
                                With CFDRow
                                    .uuid = GetStringValue(ArrayString, 1)
                                    ' A blank cancellation field becomes 0 through
                                    ' GetDecimalValue, while text that is not numeric aborts the
                                    ' file.
                                    .Cancelado = GetDecimalValue(ArrayString, 2)
                                    ' A blank or non-date field leaves FechaCancelacion unset.
                                    ' IsDate is culture-lenient, so a date it accepts in a layout
                                    ' ParseDate does not know still throws and aborts the file.
                                    If Not String.IsNullOrEmpty(GetStringValue(ArrayString, 4)) And IsDate(GetStringValue(ArrayString, 4)) Then .FechaCancelacion = ParseDate(GetStringValue(ArrayString, 4))
                                    .RFCEmisor = GetStringValue(ArrayString, 3)

                                End With
                                GetStringValue(ArrayString, 3)
                                Dim str1 = GetStringValue(ArrayString, 3).ToString
                                Result.Add(CFDRow)
                            End If
                        End While

                        _reader.Close()

                        ProcessedPath += String.Format("\{0}", Format(Now, "yyyy-MM-dd"))

                        If (Not Directory.Exists(ProcessedPath)) Then
                            Directory.CreateDirectory(ProcessedPath)
                        End If

                        Dim FinalProcessedPath As String = Path.Combine(ProcessedPath, _file.Name)

                        If File.Exists(FinalProcessedPath) Then File.Delete(FinalProcessedPath)

                        File.Move(NewFilePath, FinalProcessedPath)
                    End If
                End If
            Catch ex As Exception
                ' Any failure, including a format error from GetStringValue, reaches the caller
                ' with this prefix added to its message.
                Throw New Exception("Ocurrió el sigte. error al cargar el archivo: " + ex.Message)
            End Try
        End If
        Return Result
    End Function
#End Region
#Region "Import Parse"
    ''' <summary>
    ''' Returns the trimmed element at Position and throws for a null or empty array or a position
    ''' past the end. Callers start at 1 because element 0 is the empty text before the leading "|".
    ''' </summary>
    Public Function GetStringValue(ByVal DataArray As String(), ByVal Position As Integer) As String
        Dim Result As String
        Try
            If DataArray IsNot Nothing AndAlso DataArray.Length > 0 Then
                If DataArray.Length > Position Then
                    ' Trimming means "  ABC " is stored as "ABC", so padding inside a field never
                    ' reaches the record.
                    Dim str_Value As String = DataArray(Position).ToString.Trim()
                    Result = str_Value
                Else
                    Throw New Exception("No se encuentra el elemento en el arreglo.")
                End If
            Else
                Throw New Exception("El arreglo es obligatorio para esta función.")
            End If
        Catch ex As Exception
            ' Every failure, including an index error from a negative Position, is written to the
            ' console and rethrown with this prefix.
            Dim ExceptionMessage As String = String.Format("Ocurrió el sigte. error al leer los datos: {0}", ex.Message)
            Console.WriteLine(ExceptionMessage)
            Throw New Exception(ExceptionMessage)
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Converts the element at Position to Decimal, accepting an optional "$" and treating a blank
    ''' field as 0.
    ''' </summary>
    Public Function GetDecimalValue(ByVal DataArray As String(), ByVal Position As Integer) As Decimal
        Dim ResultDecimal As Decimal
        Dim StringValue As String
        Try
            If DataArray IsNot Nothing AndAlso DataArray.Length > 0 Then
                If DataArray.Length > Position Then
                    StringValue = DataArray(Position)
                    If Not String.IsNullOrEmpty(StringValue) Then
                        ' All "$" signs are removed, so "$1250.75" becomes "1250.75" before the
                        ' numeric check.
                        Dim _numvalue As String = StringValue.Replace("$", String.Empty)
                        StringValue = _numvalue
                    End If
                    ' A blank or whitespace-only value passes here, and Val of the trimmed empty
                    ' string gives 0 rather than an error.
                    If String.IsNullOrWhiteSpace(StringValue) OrElse IsNumeric(StringValue) Then
                        ' Val always reads "." as the decimal point whatever the culture, and its
                        ' Double result is converted to Decimal, so "1250.75" yields 1250.75.
                        ResultDecimal = Val(StringValue.Trim())
                    Else
                        Throw New Exception(String.Format("El valor 'Cantidad' en la posición {0} no es un valor numérico.", Position))
                    End If
                Else
                    Throw New Exception("No se encuentra el elemento en el arreglo.")
                End If
            Else
                Throw New Exception("El arreglo es obligatorio para esta función.")
            End If
        Catch ex As Exception
            Dim ExceptionMessage As String = String.Format("Ocurrió el sigte. error al leer los datos: {0}", ex.Message)
            Console.WriteLine(ExceptionMessage)
            Throw New Exception(ExceptionMessage)
        End Try
        Return ResultDecimal
    End Function
    ''' <summary>
    ''' Returns a boxed DateTime and tries each accepted layout in turn. It throws a single generic
    ''' exception when none match.
    ''' </summary>
    Public Function ParseDate(ByVal value As String) As Object
        ' The date-only layout is tried first. A value with a time part fails it and is then
        ' matched by the second layout.
        For Each format As String In New String() {"yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss"}
            Try
                ' A Nothing provider means the current culture. The match is exact, so a time
                ' separated by a space instead of "T" fits neither layout.
                Return DateTime.ParseExact(value.Trim(), format.Trim(), Nothing)
            Catch
            End Try
        Next
        ' Reached for an empty string or any other text matching neither layout. A Nothing value
        ' also ends here, because its Trim failure is swallowed by the loop.
        Throw New Exception("Error al tratar de convertir la fecha.")
    End Function
#End Region
#End Region

End Class
End Namespace

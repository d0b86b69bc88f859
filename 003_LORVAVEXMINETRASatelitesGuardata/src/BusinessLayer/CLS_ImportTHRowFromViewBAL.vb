' Turns one row of a data view into a single master record object, and also offers two helpers
' that read a trimmed string or a comma-free decimal from a split text row by index.
' ImportRowFromView reads a fixed set of column names from the row. It replaces database nulls
' with an empty string, zero, False or DateTime.MinValue, and picks the periodicity and XML
' columns by the view kind passed in. Its result is a list with at most one element, so an empty
' list, Nothing and a one-element list each mean a different outcome. The two array helpers report
' every failure by writing it to the console and throwing a new general exception. The connection
' string is taken from global configuration when the object is built.
Imports System.Data.OleDb
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace BusinessLayer
Public Class CLS_ImportTHRowFromViewBAL

#Region "Attributes"
    ''' <summary>
    ''' Backing field for ConnectionString. It stays Nothing when the configured value is blank,
    ''' because the constructor then skips the assignment.
    ''' </summary>
    Private _ConnectionString As String
#End Region


    Public Sub New()

        ' A null, empty or whitespace-only configured value is not copied, so the property keeps
        ' its default of Nothing rather than holding a blank string.
        If (Not String.IsNullOrWhiteSpace(PROCNASA.GLOBAL.CONFIG.SystemConnectionString)) Then
            Me.ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End If
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Plain read/write wrapper with no validation, so callers may replace the configured value
    ''' with any string, including Nothing.
    ''' </summary>
    Public Property ConnectionString As String
        Get
            Return Me._ConnectionString
        End Get
        Set(value As String)
            Me._ConnectionString = value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Maps one view row onto a CLS_gMaestraInfo and returns it in a list. A Nothing row gives an
    ''' empty list, any exception while reading gives Nothing, and success gives exactly one
    ''' element. TypeView decides only which periodicity and XML columns are read.
    ''' </summary>
    Public Function ImportRowFromView(
        ByVal RowFromView As DataRow,
        ByVal TypeView As CLS_ImportTHFromView_Info.Vistas) As List(Of CLS_gMaestraInfo)
        Dim FromViewMaestraList As New List(Of CLS_gMaestraInfo)

        ' With no row there is nothing to map, so execution falls through to the final return and
        ' the caller gets an empty list, not Nothing.
        If (RowFromView IsNot Nothing) Then
            Try
                ' This writes the empty string back into the caller's DataRow, so the row is
                ' changed by the call. It also lets the version comparison below run on a string
                ' instead of DBNull.
                If (IsDBNull(RowFromView("Version"))) Then
                    RowFromView("Version") = String.Empty
                End If

                ' Object-to-string comparison here is late bound, and Or evaluates both sides. For
                ' example, "3.3" or "3.2" take this branch and return at once, while "4.0" or a
                ' blank version fall through to the generic mapping further down.
                If (RowFromView("Version") = "3.3" Or RowFromView("Version") = "3.2") Then
                    Dim Factura As New CLS_gMaestraInfo

                    With Factura
                        ' By now Version cannot be DBNull, because a null was replaced just above.
                        .Version = RowFromView("Version")


                        ' Each lookup is by column name, so the row's table must contain every
                        ' column read on this path. A missing name raises an exception that the
                        ' catch turns into a Nothing result.
                        If (Not IsDBNull(RowFromView("Tipo De Comprobante"))) Then
                            .TipoComprobante = RowFromView("Tipo De Comprobante")
                        Else
                            .TipoComprobante = String.Empty
                        End If
                        If (Not IsDBNull(RowFromView("Folio"))) Then
                            .Folio = RowFromView("Folio")
                        Else
                            .Folio = String.Empty
                        End If
                        If (Not IsDBNull(RowFromView("Serie"))) Then
                            .Serie = RowFromView("Serie")
                        Else
                            .Serie = String.Empty
                        End If
                        If (Not IsDBNull(RowFromView("UUID"))) Then
                            .uuid = RowFromView("UUID")
                        Else
                            .uuid = String.Empty
                        End If
                        If (Not IsDBNull(RowFromView("Origen"))) Then
                            .Origen = RowFromView("Origen")
                        Else
                            .Origen = String.Empty
                        End If
                        If (Not IsDBNull(RowFromView("Fecha Timbrado"))) Then
                            ' Convert.ToDateTime parses string values using the current culture. A
                            ' text date that does not parse throws and makes the whole call return
                            ' Nothing, while a null date becomes DateTime.MinValue.
                            .FechaTimbrado = Convert.ToDateTime(RowFromView("Fecha Timbrado"))
                        Else
                            .FechaTimbrado = DateTime.MinValue
                        End If
                        If (Not IsDBNull(RowFromView("Razon Social Emisor"))) Then
                            .RazonSocialEmisor = RowFromView("Razon Social Emisor")
                        Else
                            .RazonSocialEmisor = String.Empty
                        End If
                        If (Not IsDBNull(RowFromView("Razon Social Receptor"))) Then
                            .RazonSocialReceptor = RowFromView("Razon Social Receptor")
                        Else
                            .RazonSocialReceptor = String.Empty
                        End If
                        If (Not IsDBNull(RowFromView("RFC Emisor"))) Then
                            .RFCEmisor = RowFromView("RFC Emisor")
                        Else
                            .RFCEmisor = String.Empty
                        End If
                        If (Not IsDBNull(RowFromView("RFC Receptor"))) Then
                            .RFCReceptor = RowFromView("RFC Receptor")
                        Else
                            .RFCReceptor = String.Empty
                        End If
                        If (Not IsDBNull(RowFromView("Fecha de Facturación"))) Then
                            .FechaFacturacion = Convert.ToDateTime(RowFromView("Fecha de Facturación"))
                        Else
                            .FechaFacturacion = DateTime.MinValue
                        End If
                        If (Not IsDBNull(RowFromView("Forma De Pago"))) Then
                            .FormaDePago = RowFromView("Forma De Pago")
                        Else
                            .FormaDePago = String.Empty
                        End If
                        If (Not IsDBNull(RowFromView("Método de Pago"))) Then
                            .MetodoDePago = RowFromView("Método de Pago")
                        Else
                            .MetodoDePago = String.Empty
                        End If
                        If (Not IsDBNull(RowFromView("Moneda"))) Then
                            .Moneda = RowFromView("Moneda")
                        Else
                            .Moneda = String.Empty
                        End If
                        If (Not IsDBNull(RowFromView("Tipo de Cambio"))) Then
                            ' Numeric columns default to 0 when null. A non-null value is
                            ' converted implicitly to the property's type, and a value that cannot
                            ' convert throws and ends in Nothing.
                            .TipoDeCambio = RowFromView("Tipo de Cambio")
                        Else
                            .TipoDeCambio = 0
                        End If
                        If (Not IsDBNull(RowFromView("SubTotal"))) Then
                            .Subtotal = RowFromView("SubTotal")
                        Else
                            .Subtotal = 0
                        End If
                        If (Not IsDBNull(RowFromView("IVA"))) Then
                            .Iva = RowFromView("IVA")
                        Else
                            .Iva = 0
                        End If
                        If (Not IsDBNull(RowFromView("Total"))) Then
                            .Total = RowFromView("Total")
                        Else
                            .Total = 0
                        End If

                        ' A null cancellation flag is read as not cancelled.
                        If (Not IsDBNull(RowFromView("Cancelado"))) Then
                            .Cancelado = RowFromView("Cancelado")
                        Else
                            .Cancelado = False
                        End If

                        If (Not IsDBNull(RowFromView("Clave de Nomina"))) Then
                            .ClaveNomina = RowFromView("Clave de Nomina")
                        Else
                            .ClaveNomina = String.Empty
                        End If

                        If (Not IsDBNull(RowFromView("Tipo Nomina"))) Then
                            .TipoNomina = RowFromView("Tipo Nomina")
                        Else
                            .TipoNomina = String.Empty
                        End If

                        ' Emitidos and Recibidos read differently named columns for the same two
                        ' properties. The view kind therefore has to match the view the row came
                        ' from, or the named columns may be missing.
                        Select Case TypeView
                            Case CLS_ImportTHFromView_Info.Vistas.Emitidos
                                If (Not IsDBNull(RowFromView("Periodicidad Pago Emitidos"))) Then
                                    .PeriodicidadPago = RowFromView("Periodicidad Pago Emitidos")
                                Else
                                    .PeriodicidadPago = String.Empty
                                End If

                                If (Not IsDBNull(RowFromView("XML"))) Then
                                    .XML = RowFromView("XML")
                                Else
                                    .XML = String.Empty
                                End If

                            Case CLS_ImportTHFromView_Info.Vistas.Recibidos
                                If (Not IsDBNull(RowFromView("Periodicidad Pago Recibidos"))) Then
                                    .PeriodicidadPago = RowFromView("Periodicidad Pago Recibidos")
                                Else
                                    .PeriodicidadPago = String.Empty
                                End If

                                If (Not IsDBNull(RowFromView("XML Recibidos"))) Then
                                    .XML = RowFromView("XML Recibidos")
                                Else
                                    .XML = String.Empty
                                End If

                            ' Any other view kind is handled like Emitidos and reads the emitted
                            ' periodicity column and the plain XML column.
                            Case Else
                                If (Not IsDBNull(RowFromView("Periodicidad Pago Emitidos"))) Then
                                    .PeriodicidadPago = RowFromView("Periodicidad Pago Emitidos")
                                Else
                                    .PeriodicidadPago = String.Empty
                                End If

                                If (Not IsDBNull(RowFromView("XML"))) Then
                                    .XML = RowFromView("XML")
                                Else
                                    .XML = String.Empty
                                End If
                        End Select

                    End With
                    FromViewMaestraList.Add(Factura)
                    ' Returning here keeps the generic mapping below from running, so only one
                    ' object is ever added.
                    Return FromViewMaestraList
                End If


                ' Generic mapping for every version other than 3.3 and 3.2. It reads the same
                ' columns with the same null defaults as the branch above.
                Dim oMaestra As New CLS_gMaestraInfo

                With oMaestra
                    ' This check always passes, because a null Version was already replaced with
                    ' an empty string before the version test.
                    If (Not IsDBNull(RowFromView("Version"))) Then
                        .Version = RowFromView("Version")
                    End If
                    If (Not IsDBNull(RowFromView("Tipo De Comprobante"))) Then
                        .TipoComprobante = RowFromView("Tipo De Comprobante")
                    Else
                        .TipoComprobante = String.Empty
                    End If
                    If (Not IsDBNull(RowFromView("Folio"))) Then
                        .Folio = RowFromView("Folio")
                    Else
                        .Folio = String.Empty
                    End If
                    If (Not IsDBNull(RowFromView("Serie"))) Then
                        .Serie = RowFromView("Serie")
                    Else
                        .Serie = String.Empty
                    End If
                    If (Not IsDBNull(RowFromView("UUID"))) Then
                        .uuid = RowFromView("UUID")
                    Else
                        .uuid = String.Empty
                    End If
                    If (Not IsDBNull(RowFromView("Origen"))) Then
                        .Origen = RowFromView("Origen")
                    Else
                        .Origen = String.Empty
                    End If
                    If (Not IsDBNull(RowFromView("Fecha Timbrado"))) Then
                        .FechaTimbrado = Convert.ToDateTime(RowFromView("Fecha Timbrado"))
                    Else
                        .FechaTimbrado = DateTime.MinValue
                    End If
                    If (Not IsDBNull(RowFromView("Razon Social Emisor"))) Then
                        .RazonSocialEmisor = RowFromView("Razon Social Emisor")
                    Else
                        .RazonSocialEmisor = String.Empty
                    End If
                    If (Not IsDBNull(RowFromView("Razon Social Receptor"))) Then
                        .RazonSocialReceptor = RowFromView("Razon Social Receptor")
                    Else
                        .RazonSocialReceptor = String.Empty
                    End If
                    If (Not IsDBNull(RowFromView("RFC Emisor"))) Then
                        .RFCEmisor = RowFromView("RFC Emisor")
                    Else
                        .RFCEmisor = String.Empty
                    End If
                    If (Not IsDBNull(RowFromView("RFC Receptor"))) Then
                        .RFCReceptor = RowFromView("RFC Receptor")
                    Else
                        .RFCReceptor = String.Empty
                    End If
                    If (Not IsDBNull(RowFromView("Fecha de Facturación"))) Then
                        .FechaFacturacion = Convert.ToDateTime(RowFromView("Fecha de Facturación"))
                    Else
                        .FechaFacturacion = DateTime.MinValue
                    End If
                    If (Not IsDBNull(RowFromView("Forma De Pago"))) Then
                        .FormaDePago = RowFromView("Forma De Pago")
                    Else
                        .FormaDePago = String.Empty
                    End If
                    If (Not IsDBNull(RowFromView("Método de Pago"))) Then
                        .MetodoDePago = RowFromView("Método de Pago")
                    Else
                        .MetodoDePago = String.Empty
                    End If
                    If (Not IsDBNull(RowFromView("Moneda"))) Then
                        .Moneda = RowFromView("Moneda")
                    Else
                        .Moneda = String.Empty
                    End If
                    If (Not IsDBNull(RowFromView("Tipo de Cambio"))) Then
                        .TipoDeCambio = RowFromView("Tipo de Cambio")
                    Else
                        .TipoDeCambio = 0
                    End If
                    If (Not IsDBNull(RowFromView("SubTotal"))) Then
                        .Subtotal = RowFromView("SubTotal")
                    Else
                        .Subtotal = 0
                    End If
                    If (Not IsDBNull(RowFromView("IVA"))) Then
                        .Iva = RowFromView("IVA")
                    Else
                        .Iva = 0
                    End If
                    If (Not IsDBNull(RowFromView("Total"))) Then
                        .Total = RowFromView("Total")
                    Else
                        .Total = 0
                    End If

                    If (Not IsDBNull(RowFromView("Cancelado"))) Then
                        .Cancelado = RowFromView("Cancelado")
                    Else
                        .Cancelado = False
                    End If

                    If (Not IsDBNull(RowFromView("Clave de Nomina"))) Then
                        .ClaveNomina = RowFromView("Clave de Nomina")
                    Else
                        .ClaveNomina = String.Empty
                    End If

                    If (Not IsDBNull(RowFromView("Tipo Nomina"))) Then
                        .TipoNomina = RowFromView("Tipo Nomina")
                    Else
                        .TipoNomina = String.Empty
                    End If

                    Select Case TypeView
                        Case CLS_ImportTHFromView_Info.Vistas.Emitidos
                            If (Not IsDBNull(RowFromView("Periodicidad Pago Emitidos"))) Then
                                .PeriodicidadPago = RowFromView("Periodicidad Pago Emitidos")
                            Else
                                .PeriodicidadPago = String.Empty
                            End If

                            If (Not IsDBNull(RowFromView("XML"))) Then
                                .XML = RowFromView("XML")
                            Else
                                .XML = String.Empty
                            End If

                        Case CLS_ImportTHFromView_Info.Vistas.Recibidos
                            If (Not IsDBNull(RowFromView("Periodicidad Pago Recibidos"))) Then
                                .PeriodicidadPago = RowFromView("Periodicidad Pago Recibidos")
                            Else
                                .PeriodicidadPago = String.Empty
                            End If

                            If (Not IsDBNull(RowFromView("XML Recibidos"))) Then
                                .XML = RowFromView("XML Recibidos")
                            Else
                                .XML = String.Empty
                            End If

                        Case Else
                            If (Not IsDBNull(RowFromView("Periodicidad Pago Emitidos"))) Then
                                .PeriodicidadPago = RowFromView("Periodicidad Pago Emitidos")
                            Else
                                .PeriodicidadPago = String.Empty
                            End If

                            If (Not IsDBNull(RowFromView("XML"))) Then
                                .XML = RowFromView("XML")
                            Else
                                .XML = String.Empty
                            End If
                    End Select

                End With

                ' Execution then reaches the final return with a single-element list.
                FromViewMaestraList.Add(oMaestra)
            Catch ex As Exception
                ' Every failure, such as a missing column or a failed conversion, is reported only
                ' as Nothing. Callers must tell this apart from the empty list returned for a
                ' Nothing row.
                Return Nothing
            End Try
        End If

        ' Reached with an empty list when RowFromView is Nothing, or with one element after the
        ' generic mapping.
        Return FromViewMaestraList
    End Function

    ''' <summary>
    ''' Get value from string array
    ''' </summary>
    ''' <param name="DataArray">Row string content</param>
    ''' <param name="Position">Position value</param>
    ''' <returns>String value</returns>
    Public Function GetStringValue(ByVal DataArray As String(), ByVal Position As Integer) As String
        ' The validation exceptions thrown inside this Try are caught by its own Catch, so every
        ' error leaves the method re-wrapped. For example, a Nothing array surfaces as "Exception
        ' [Invalid array!. Please verify this.]".
        Try
            If (DataArray IsNot Nothing AndAlso DataArray.Length > 0) Then
                ' Only the upper bound is checked. A negative Position passes this test and fails
                ' on indexing instead, which is then re-wrapped by the Catch.
                If (DataArray.Length > Position) Then
                    ' Trims leading and trailing whitespace, so {" A ", "B"} with Position 0
                    ' returns "A". A Nothing element fails on ToString and is reported through the
                    ' Catch.
                    Dim ReturnValue As String = DataArray(Position).ToString().Trim()
                    Return ReturnValue
                End If

                ' Position equals or exceeds Length, for example Position 2 with a two-element
                ' array.
                Throw New Exception("Invalid Position to get value. > Length!")
            End If

            Throw New Exception("Invalid array!. Please verify this.")
        Catch ex As Exception
            ' The new exception keeps only the original message text, not its type or inner
            ' exception, so callers can only catch the general Exception type.
            Dim Message As String = String.Format("Exception [{0}]", ex.Message)
            Console.WriteLine(Message)
            Throw New Exception(Message)
        End Try
    End Function

    ''' <summary>
    ''' Get value from string array
    ''' </summary>
    ''' <param name="DataArray">Row string content</param>
    ''' <param name="Position">Position value</param>
    ''' <returns>Decimal value</returns>
    Public Function GetDecimalValue(ByVal DataArray As String(), ByVal Position As Integer) As Decimal
        Dim SafeValue As String
        Try
            If (DataArray IsNot Nothing AndAlso DataArray.Length > 0) Then
                If (DataArray.Length > Position) Then
                    ' Indexing happens before any parsing, so an out-of-range negative Position is
                    ' also reported through the Catch.
                    SafeValue = DataArray(Position)

                    If (Not String.IsNullOrEmpty(SafeValue)) Then
                        ' Removing commas lets grouped numbers pass the numeric test, so
                        ' "1,234.50" becomes "1234.50".
                        SafeValue = SafeValue.Replace(",", String.Empty)
                    End If

                    ' A whitespace-only value is accepted and becomes 0, because Val of an empty
                    ' string is 0. A numeric value is parsed by Val as a Double with a period
                    ' decimal separator and then converted to Decimal, so "1234.50" yields 1234.5.
                    If (String.IsNullOrWhiteSpace(SafeValue) OrElse IsNumeric(SafeValue)) Then
                        ''Return decimal value
                        Return New Decimal(Val(SafeValue.Trim()))
                    End If

                    ' Text such as "abc" reaches this point and is reported to the caller as
                    ' "Exception [The value at position 3 is not of numeric type]" when Position
                    ' is 3.
                    Throw New Exception(String.Format("The value at position {0} is not of numeric type", Position))
                End If

                Throw New Exception("Invalid Position to get value. > Length!")
            End If

            Throw New Exception("Invalid array!. Please verify this.")
        Catch ex As Exception
            ' Same handling as in GetStringValue: the message is written to the console and
            ' rethrown in a new general Exception that does not keep the original.
            Dim Message As String = String.Format("Exception [{0}]", ex.Message)
            Console.WriteLine(Message)
            Throw New Exception(Message)
        End Try
    End Function
#End Region


End Class

End Namespace

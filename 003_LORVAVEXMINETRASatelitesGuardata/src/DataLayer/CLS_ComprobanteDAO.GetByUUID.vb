' Looks up a single invoice record (CLS_ComprobanteInfo) by UUID, control number, series and
' folio, or operation id, either across every book table listed in a catalog or in one book table
' picked by date or by name. The catalog-wide lookups read the book catalog, build one SELECT per
' book table from a resource template, join them with UNION, and map only the first returned row
' through GetComprobante(DataRow). The single-book lookups build a book name from a generic
' resource name plus a four-digit year and two-digit month (or take it from the caller), resolve
' its header table through CLS_MAESTRA, and query only that table. Values from the caller pass
' through EscapeSqlValue before being formatted into SQL. Each query method turns any failure,
' including its own argument checks, into a new Exception with a fixed Spanish prefix, and returns
' Nothing when no row matches.
Option Strict Off
Imports System.Text
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects


Namespace DataLayer
Partial Public Class CLS_ComprobanteDAO
    Inherits CLS_BaseDataObject

#Region "Consultas Comprobantes "


    ''' <summary>
    ''' Searches every catalogued book table for the given UUID in the udsUUID column and returns
    ''' the first match, or Nothing when no table yields a row.
    ''' </summary>
    Public Function GetComprobanteByUUID(ByVal UUID As String) As CLS_ComprobanteInfo
        Dim FullSQL As StringBuilder

        Dim ComprobanteInfo As CLS_ComprobanteInfo = Nothing
        Dim FullDT As DataTable


        Try
            ' Only Nothing is rejected here; an empty string still runs the full catalog search
            ' with an empty UUID value.
            If UUID IsNot Nothing Then
                ' The catalog gives one row per book; its CAT_LIBROS__NOMBRE_TABLE column holds
                ' the table to query for that book.
                Dim DtBook As DataTable = SqlHelper.ExecuteDatatable(My.Resources.SQL_OBTENER_CATALOGO_LIBROS, ConnectionString)
                Dim DtBooks As DataTable = DtBook
                FullSQL = New StringBuilder

                If DtBooks IsNot Nothing AndAlso DtBooks.Rows.Count > 0 Then
                    For Each RowBook As DataRow In DtBooks.Rows
                        If Not String.IsNullOrEmpty(RowBook(CAT_LIBROS__NOMBRE_TABLE).ToString()) Then
                            ' The separator is added only once FullSQL already holds a SELECT, so
                            ' N usable books give N-1 UNIONs; for books A, B with an empty table
                            ' name, and C, the text is the SELECT for A, one UNION, then the
                            ' SELECT for C.
                            If Not String.IsNullOrEmpty(FullSQL.ToString().Trim()) Then FullSQL.AppendLine(" UNION ")
                            ' Template arguments in order: {0} column list, {1} trimmed table
                            ' name, {2} column to filter on, {3} escaped value to compare with.
                            FullSQL.AppendLine(String.Format(My.Resources.Select_Comprobante_based_Book,
                                                                   GetComprobanteFieldList(False),
                                                                    RowBook(CAT_LIBROS__NOMBRE_TABLE).ToString().Trim(),
                                                                   "udsUUID",
                                                                   EscapeSqlValue(UUID)))
                        End If
                    Next
                End If
                ' If the catalog was empty or every table name was blank, FullSQL stays empty, no
                ' query runs and the method returns Nothing.
                If Not String.IsNullOrEmpty(FullSQL.ToString().Trim()) Then
                    FullDT = SqlHelper.ExecuteDatatable(FullSQL.ToString(), ConnectionString)
                    If FullDT IsNot Nothing AndAlso FullDT.Rows.Count > 0 Then
                        ' Only the first row is mapped; any further matches from other books are
                        ' ignored.
                        ComprobanteInfo = GetComprobante(FullDT.Rows(0))
                    End If
                End If
            Else
                ' Thrown inside the Try, so the caller receives it rewrapped with the prefix from
                ' the Catch below.
                Throw New System.Exception("Se requiere Fecha y Folio UUID para recuperar la informacion.")
            End If
        Catch ex As System.Exception
            ' The new exception carries only the original message text, not the original
            ' exception, and the same text is written to the console first.
            Dim msg = String.Format("Ocurrio un error al consultar la factura en el Generador de reportes de Guardata. {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New System.Exception(msg)

        End Try
        Return ComprobanteInfo
    End Function
    ''' <summary>
    ''' Same catalog-wide UNION search as GetComprobanteByUUID, but matching the control number in
    ''' fldnoControl together with the series in fldSerie.
    ''' </summary>
    Public Function GetComprobanteByNoControl(ByVal SerieName As String, ByVal NoControl As String) As CLS_ComprobanteInfo
        Dim FullSQL As StringBuilder

        Dim ComprobanteInfo As CLS_ComprobanteInfo = Nothing
        Dim FullDT As DataTable


        Try
            ' Only NoControl is checked; SerieName may be Nothing and is then searched as an empty
            ' series.
            If NoControl IsNot Nothing Then
                Dim DtBook As DataTable = SqlHelper.ExecuteDatatable(My.Resources.SQL_OBTENER_CATALOGO_LIBROS, ConnectionString)
                Dim DtBooks As DataTable = DtBook
                FullSQL = New StringBuilder

                If DtBooks IsNot Nothing AndAlso DtBooks.Rows.Count > 0 Then
                    For Each RowBook As DataRow In DtBooks.Rows
                        If Not String.IsNullOrEmpty(RowBook(CAT_LIBROS__NOMBRE_TABLE).ToString()) Then
                            If Not String.IsNullOrEmpty(FullSQL.ToString().Trim()) Then FullSQL.AppendLine(" UNION ")
                            ' This template takes six arguments: the column list, the table, the
                            ' control-number column, its escaped value, the series clause text and
                            ' the escaped series; the series is trimmed but NoControl is not.
                            FullSQL.AppendLine(String.Format(My.Resources.Select_Comprobante_based_Book_NoControl,
                                                                   GetComprobanteFieldList(False),
                                                                    RowBook(CAT_LIBROS__NOMBRE_TABLE).ToString().Trim(),
                                                                   "fldnoControl",
                                                                   EscapeSqlValue(NoControl),
                                                                   " AND fldSerie ",
                                                                   EscapeSqlValue(If(SerieName, String.Empty).Trim())))
                        End If
                    Next
                End If
                If Not String.IsNullOrEmpty(FullSQL.ToString().Trim()) Then
                    FullDT = SqlHelper.ExecuteDatatable(FullSQL.ToString(), ConnectionString)
                    If FullDT IsNot Nothing AndAlso FullDT.Rows.Count > 0 Then
                        ComprobanteInfo = GetComprobante(FullDT.Rows(0))
                    End If
                End If
            Else
                Throw New System.Exception("Se requiere Fecha y Folio UUID para recuperar la informacion.")
            End If
        Catch ex As System.Exception
            Dim msg = String.Format("Ocurrio un error al consultar la factura en el Generador de reportes de Guardata. {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New System.Exception(msg)
        End Try
        Return ComprobanteInfo
    End Function
    ''' <summary>
    ''' Searches only the books the catalog lists for the year and month of Fecha, matching both
    ''' series and folio, and returns the first match.
    ''' </summary>
    Public Function GetComprobanteBySerieFolioFecha(ByVal SerieName As String, ByVal FolioNumber As String, ByVal Fecha As Date) As CLS_ComprobanteInfo
        Dim FullSQL As StringBuilder

        Dim ComprobanteInfo As CLS_ComprobanteInfo = Nothing
        Dim FullDT As DataTable


        Try
            If SerieName IsNot Nothing Then
                ' The month is left-padded to two characters, so month 4 is sent as "04" and month
                ' 11 as "11"; the year is passed as a plain integer.
                Dim DtBook As DataTable = SqlHelper.ExecuteDatatable(String.Format(My.Resources.SQL_OBTENER_CATALOGO_BookByMonth, Fecha.Year, Fecha.Month.ToString().PadLeft(2, "0")), ConnectionString)
                Dim DtBooks As DataTable = DtBook
                FullSQL = New StringBuilder

                If DtBooks IsNot Nothing AndAlso DtBooks.Rows.Count > 0 Then
                    For Each RowBook As DataRow In DtBooks.Rows
                        If Not String.IsNullOrEmpty(RowBook(CAT_LIBROS__NOMBRE_TABLE).ToString()) Then
                            If Not String.IsNullOrEmpty(FullSQL.ToString().Trim()) Then FullSQL.AppendLine(" UNION ")

                            ' Both filter clauses are passed as text fragments plus escaped
                            ' values, so the template must place each value right after its
                            ' fragment.
                            FullSQL.AppendLine(String.Format(My.Resources.Select_Comprobante_based_Book_SerieFolio,
                                                                   GetComprobanteFieldList(False),
                                                                    RowBook(CAT_LIBROS__NOMBRE_TABLE).ToString().Trim(),
                                                                   " AND fldSerie ",
                                                                   EscapeSqlValue(SerieName),
                                                                   " AND udsFolio",
                                                                   EscapeSqlValue(FolioNumber)))
                        End If
                    Next
                End If
                If Not String.IsNullOrEmpty(FullSQL.ToString().Trim()) Then
                    FullDT = SqlHelper.ExecuteDatatable(FullSQL.ToString(), ConnectionString)
                    If FullDT IsNot Nothing AndAlso FullDT.Rows.Count > 0 Then
                        ComprobanteInfo = GetComprobante(FullDT.Rows(0))
                    End If
                End If
            Else
                Throw New System.Exception("Se requiere Fecha y Folio UUID para recuperar la informacion.")
            End If
        Catch ex As System.Exception
            ' Uses a different message prefix from the UUID lookups, so callers can tell the two
            ' failure paths apart by text.
            Dim msg = String.Format("Ocurrio un error al Cargar Comprobante. . {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New System.Exception(msg)

        End Try
        Return ComprobanteInfo
    End Function
    ''' <summary>
    ''' Reads one month's book, chosen by Fechafacturacion or else by the invoice's own InvoiceDate,
    ''' and finds the row matching its series and folio.
    ''' </summary>
    Public Function GetComprobanteBySerieFolio(ByVal ComprobanteInfo As CLS_ComprobanteInfo, Optional ByVal Fechafacturacion As Date = Nothing) As CLS_ComprobanteInfo
        Dim myCLS_CONF_BOOKS As New CLS_Conf_Bloq With {.ConnectionString = ConnectionString}
        Dim CLS_MAESTRA As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
        Dim myBookId As String
        Dim DT As DataTable
        Dim myBookName As String
        Dim TableName As String


        Dim myYear As String = ""
        Dim myMonth As String = ""

        Dim ComprobanteBookInfo As CLS_ComprobanteInfo = Nothing


        Try

            ' An omitted Fechafacturacion is the default Date value, so passing that default
            ' explicitly also falls back to InvoiceDate.
            If Fechafacturacion <> Nothing Then
                myYear = Format(Fechafacturacion.Year, "0000")
                ' IIf yields Object, hence CStr; month 9 becomes "09" and month 12 stays "12".
                myMonth = CStr(IIf(Fechafacturacion.Month < 10, String.Format("0{0}", Fechafacturacion.Month), Fechafacturacion.Month.ToString()))


            Else
                myYear = Format(ComprobanteInfo.InvoiceDate.Year, "0000")

                myMonth = CStr(IIf(ComprobanteInfo.InvoiceDate.Month < 10, String.Format("0{0}", ComprobanteInfo.InvoiceDate.Month), ComprobanteInfo.InvoiceDate.Month.ToString()))
            End If

            ' The book name is the generic resource name followed by the four-digit zero-padded
            ' year and the two-digit month, and must match how books are named in the
            ' configuration.
            myBookName = String.Format("{0}{1}{2}", My.Resources.SQL_BOOK_INVOICE_GENERIC_NAME, myYear, myMonth)
            myBookId = myCLS_CONF_BOOKS.GetBookId(myBookName)
            ' The header table name for that book comes from CLS_MAESTRA and is formatted directly
            ' into the SQL as placeholder {0}.
            TableName = CLS_MAESTRA.GetHeaderTableName(myBookName)

            ' FolioNumber is turned into text before escaping, so the template compares it as a
            ' quoted string value.
            Dim SQL As String = String.Format(My.Resources.SQL_OBTIENE_FACTURA_BY_SERIE_FOLIO, TableName, EscapeSqlValue(ComprobanteInfo.FolioSeries), EscapeSqlValue(ComprobanteInfo.FolioNumber.ToString()))
            DT = SqlHelper.ExecuteDatatable(SQL, ConnectionString)

            If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                Dim RowHeader As DataRow = DT.Rows(0)
                ComprobanteBookInfo = GetComprobante(RowHeader)
                ' The mapped row does not supply the book id, so the caller's ComprobanteBookId is
                ' copied onto the result.
                ComprobanteBookInfo.ComprobanteBookId = ComprobanteInfo.ComprobanteBookId
            End If

            Return ComprobanteBookInfo

        Catch ex As System.Exception
            ' Unlike the catalog-wide lookups, this wrapper does not write the message to the
            ' console before rethrowing.
            Throw New System.Exception(String.Format("Ocurrio un error al Cargar Comprobante. . {0}", ex.Message))
        End Try

    End Function


    ''' <summary>
    ''' Looks up the UUID in the single book named after the invoice's InvoiceDate rather than
    ''' searching every catalogued book.
    ''' </summary>
    Public Function GetComprobanteByUUID(ByVal ComprobanteInfo As CLS_ComprobanteInfo) As CLS_ComprobanteInfo
        Dim myBookId As String
        Dim DT As DataTable
        Dim myBookName As String
        Dim TableName As String

        Dim ComprobanteBookInfo As CLS_ComprobanteInfo = Nothing


        Try
            ' Year 5 would format as "0005"; the month follows the same one- or two-digit padding
            ' rule as GetComprobanteBySerieFolio.
            Dim myYear As String = Format(ComprobanteInfo.InvoiceDate.Year, "0000")
            Dim myMonth As String = CStr(IIf(ComprobanteInfo.InvoiceDate.Month < 10, String.Format("0{0}", ComprobanteInfo.InvoiceDate.Month), ComprobanteInfo.InvoiceDate.Month.ToString()))

            myBookName = String.Format("{0}{1}{2}", My.Resources.SQL_BOOK_INVOICE_GENERIC_NAME, myYear, myMonth)
            Dim myCLS_CONF_BOOKS As New CLS_Conf_Bloq With {.ConnectionString = ConnectionString}
            myBookId = myCLS_CONF_BOOKS.GetBookId(myBookName)
            Dim CLS_MAESTRA As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
            TableName = CLS_MAESTRA.GetHeaderTableName(myBookName)

            ' The SQL is a single-table query, so no UNION is built and the catalog is not read.
            Dim SQL As String = String.Format(My.Resources.SQL_OBTIENE_FACTURA_BY_UUID, TableName, EscapeSqlValue(ComprobanteInfo.UUID))
            DT = SqlHelper.ExecuteDatatable(SQL, ConnectionString)

            If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                Dim RowHeader As DataRow = DT.Rows(0)
                ComprobanteBookInfo = GetComprobante(RowHeader)
                ' Copies the caller's ComprobanteBookId onto the result, as the row-based mapping
                ' leaves it unset.
                ComprobanteBookInfo.ComprobanteBookId = ComprobanteInfo.ComprobanteBookId
            End If

            Return ComprobanteBookInfo

        Catch ex As System.Exception
            Throw New System.Exception(String.Format("Ocurrio un error al consultar la factura en el Generador de reportes de Guardata. {0}", ex.Message))
        End Try

    End Function


    ''' <summary>
    ''' Same as GetComprobanteByUUID except that an empty UUID is rejected as well as Nothing, and
    ''' the final query passes 600 as an extra argument to ExecuteDatatable.
    ''' </summary>
    Public Function GetComprobante(ByVal UUID As String) As CLS_ComprobanteInfo
        Dim FullSQL As StringBuilder

        Dim ComprobanteInfo As CLS_ComprobanteInfo = Nothing
        Dim FullDT As DataTable


        Try
            If Not String.IsNullOrEmpty(UUID) Then
                Dim DtBook As DataTable = SqlHelper.ExecuteDatatable(My.Resources.SQL_OBTENER_CATALOGO_LIBROS, ConnectionString)
                Dim DtBooks As DataTable = DtBook
                FullSQL = New StringBuilder

                If DtBooks IsNot Nothing AndAlso DtBooks.Rows.Count > 0 Then
                    For Each RowBook As DataRow In DtBooks.Rows
                        If Not String.IsNullOrEmpty(RowBook(CAT_LIBROS__NOMBRE_TABLE).ToString()) Then
                            If Not String.IsNullOrEmpty(FullSQL.ToString().Trim()) Then FullSQL.AppendLine(" UNION ")
                            FullSQL.AppendLine(String.Format(My.Resources.Select_Comprobante_based_Book,
                                                                   GetComprobanteFieldList(False),
                                                                    RowBook(CAT_LIBROS__NOMBRE_TABLE).ToString().Trim(),
                                                                   "udsUUID",
                                                                   EscapeSqlValue(UUID)))
                        End If
                    Next
                End If
                If Not String.IsNullOrEmpty(FullSQL.ToString().Trim()) Then
                    ' The extra 600 argument applies only to the combined UNION query, not to the
                    ' catalog read above.
                    FullDT = SqlHelper.ExecuteDatatable(FullSQL.ToString(), ConnectionString, 600)
                    If FullDT IsNot Nothing AndAlso FullDT.Rows.Count > 0 Then
                        ComprobanteInfo = GetComprobante(FullDT.Rows(0))
                    End If
                End If
            Else
                Throw New System.Exception("Se requiere Fecha y Folio UUID para recuperar la informacion.")
            End If
        Catch ex As System.Exception
            Dim msg = String.Format("Ocurrio un error al consultar la factura en el Generador de reportes de Guardata. {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New System.Exception(msg)

        End Try
        Return ComprobanteInfo
    End Function


    ''' <summary>
    ''' Catalog-wide search that filters on fldIDPres instead of udsUUID, using the same template
    ''' and first-row rule as the UUID lookups.
    ''' </summary>
    Public Function GetComprobantebyOPID(ByVal OpID As String) As CLS_ComprobanteInfo
        Dim FullSQL As StringBuilder

        Dim ComprobanteInfo As CLS_ComprobanteInfo = Nothing
        Dim FullDT As DataTable


        Try
            ' Empty or Nothing OpID is rejected, and the generic UUID message is what the caller
            ' sees after wrapping.
            If Not String.IsNullOrEmpty(OpID) Then
                Dim DtBook As DataTable = SqlHelper.ExecuteDatatable(My.Resources.SQL_OBTENER_CATALOGO_LIBROS, ConnectionString)
                Dim DtBooks As DataTable = DtBook
                FullSQL = New StringBuilder

                If DtBooks IsNot Nothing AndAlso DtBooks.Rows.Count > 0 Then
                    For Each RowBook As DataRow In DtBooks.Rows
                        If Not String.IsNullOrEmpty(RowBook(CAT_LIBROS__NOMBRE_TABLE).ToString()) Then
                            If Not String.IsNullOrEmpty(FullSQL.ToString().Trim()) Then FullSQL.AppendLine(" UNION ")
                            FullSQL.AppendLine(String.Format(My.Resources.Select_Comprobante_based_Book,
                                                                   GetComprobanteFieldList(False),
                                                                    RowBook(CAT_LIBROS__NOMBRE_TABLE).ToString().Trim(),
                                                                   "fldIDPres",
                                                                   EscapeSqlValue(OpID)))
                        End If
                    Next
                End If
                If Not String.IsNullOrEmpty(FullSQL.ToString().Trim()) Then
                    FullDT = SqlHelper.ExecuteDatatable(FullSQL.ToString(), ConnectionString, 600)
                    If FullDT IsNot Nothing AndAlso FullDT.Rows.Count > 0 Then
                        ComprobanteInfo = GetComprobante(FullDT.Rows(0))
                    End If
                End If
            Else
                Throw New System.Exception("Se requiere Fecha y Folio UUID para recuperar la informacion.")
            End If
        Catch ex As System.Exception
            Dim msg = String.Format("Ocurrio un error al consultar la factura en el Generador de reportes de Guardata. {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New System.Exception(msg)

        End Try
        Return ComprobanteInfo
    End Function

    ''' <summary>
    ''' Runs both the catalog read and the UNION query through the given transaction object instead
    ''' of ConnectionString, so the lookup takes part in the caller's transaction.
    ''' </summary>
    Public Function GetComprobante(ByVal UUID As String, ByVal Transaction As CLS_SqlCommandWithTransaction) As CLS_ComprobanteInfo
        Dim FullSQL As StringBuilder

        Dim ComprobanteInfo As CLS_ComprobanteInfo = Nothing
        Dim FullDT As DataTable


        Try
            If Not String.IsNullOrEmpty(UUID) Then
                ' The caller keeps ownership of Transaction; it is neither committed nor disposed
                ' here.
                Dim DtBook As DataTable = Transaction.ExecuteDatable(My.Resources.SQL_OBTENER_CATALOGO_LIBROS)
                Dim DtBooks As DataTable = DtBook
                FullSQL = New StringBuilder

                If DtBooks IsNot Nothing AndAlso DtBooks.Rows.Count > 0 Then
                    For Each RowBook As DataRow In DtBooks.Rows
                        If Not String.IsNullOrEmpty(RowBook(CAT_LIBROS__NOMBRE_TABLE).ToString()) Then
                            If Not String.IsNullOrEmpty(FullSQL.ToString().Trim()) Then FullSQL.AppendLine(" UNION ")
                            FullSQL.AppendLine(String.Format(My.Resources.Select_Comprobante_based_Book,
                                                                   GetComprobanteFieldList(False),
                                                                    RowBook(CAT_LIBROS__NOMBRE_TABLE).ToString().Trim(),
                                                                   "udsUUID",
                                                                   EscapeSqlValue(UUID)))
                        End If
                    Next
                End If
                If Not String.IsNullOrEmpty(FullSQL.ToString().Trim()) Then
                    FullDT = Transaction.ExecuteDatable(FullSQL.ToString())
                    If FullDT IsNot Nothing AndAlso FullDT.Rows.Count > 0 Then
                        ComprobanteInfo = GetComprobante(FullDT.Rows(0))
                    End If
                End If
            Else
                Throw New System.Exception("Se requiere Fecha y Folio UUID para recuperar la informacion.")
            End If
        Catch ex As System.Exception
            Dim msg = String.Format("Ocurrio un error al consultar la factura en el Generador de reportes de Guardata. {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New System.Exception(msg)

        End Try
        Return ComprobanteInfo
    End Function


    ''' <summary>
    ''' Searches a single book chosen by name, resolving its header table through CLS_MAESTRA, and
    ''' requires both UUID and BookName to be non-empty.
    ''' </summary>
    Public Function GetComprobante(ByVal UUID As String, ByVal BookName As String) As CLS_ComprobanteInfo
        Dim TableName As String
        Dim FullSQL As StringBuilder

        Dim ComprobanteInfo As CLS_ComprobanteInfo = Nothing


        Try
            If Not String.IsNullOrEmpty(UUID) AndAlso Not String.IsNullOrEmpty(BookName) Then
                Dim myCLS_MAESTRA As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
                ' A book that CLS_MAESTRA cannot resolve gives an empty table name, handled by the
                ' check below.
                TableName = myCLS_MAESTRA.GetHeaderTableName(BookName)

                ' Querying with a blank table name would build invalid SQL, so an unknown book is
                ' reported by name instead.
                If Not String.IsNullOrEmpty(TableName) Then
                    Dim FullDT As DataTable

                    FullSQL = New StringBuilder
                    FullSQL.AppendLine(String.Format(My.Resources.Select_Comprobante_based_Book,
                                                                         GetComprobanteFieldList(False),
                                                                        TableName,
                                                                       "udsUUID",
                                                                       EscapeSqlValue(UUID)))
                    FullDT = SqlHelper.ExecuteDatatable(FullSQL.ToString(), ConnectionString)
                    If FullDT IsNot Nothing AndAlso FullDT.Rows.Count > 0 Then
                        ComprobanteInfo = GetComprobante(FullDT.Rows(0))
                    End If

                Else
                    ' This message is then rewrapped by the Catch, so the caller sees the fixed
                    ' prefix followed by this text.
                    Throw New System.Exception(String.Format("El libro {0} que proporciono no existe en Gdata. ", BookName))

                End If
            Else
                Throw New System.Exception("Se requiere Fecha y Folio UUID para recuperar la informacion.")
            End If
        Catch ex As System.Exception
            Dim msg = String.Format("Ocurrio un error al consultar la factura en el Generador de reportes de Guardata. {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New System.Exception(msg)
        End Try
        Return ComprobanteInfo
    End Function

    ''' <summary>
    ''' Looks up an invoice in an explicitly named book by series, folio and issuer RFC, returning
    ''' Nothing when no row matches.
    ''' </summary>
    Public Function GetComprobanteBySerieFolio(ByVal ComprobanteInfo As CLS_ComprobanteInfo, ByVal Book_Name As String) As CLS_ComprobanteInfo
        Dim TableName As String
        Dim SQL As String
        Dim myBookId As String
        Dim DT As DataTable
        Dim RowHeader As DataRow
        Dim ComprobanteBookInfo As CLS_ComprobanteInfo = Nothing

        Try
            ' FolioNumber must be present because it is turned into text for the query;
            ' FolioSeries and EmisorRFC are not checked.
            If ComprobanteInfo.FolioNumber Is Nothing Then
                Throw New System.Exception("Se requiere información de folio para buscar")
            Else


                Dim myCLS_CONF_BOOKS As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_Conf_Bloq With {.ConnectionString = ConnectionString}
                myBookId = myCLS_CONF_BOOKS.GetBookId(Book_Name)

                Dim CLS_MAESTRA As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = ConnectionString}


                TableName = CLS_MAESTRA.GetHeaderTableName(Book_Name)

                ' Placeholders in order: {0} table, {1} escaped series, {2} escaped folio text,
                ' {3} escaped issuer RFC.
                SQL = String.Format(My.Resources.SQL_OBTIENE_FACTURA_BY_SERIE_FOLIO_RFC, TableName, EscapeSqlValue(ComprobanteInfo.FolioSeries), EscapeSqlValue(ComprobanteInfo.FolioNumber.ToString()), EscapeSqlValue(ComprobanteInfo.EmisorRFC))
                ' Goes through the class's own ExecuteDatatable overload rather than SqlHelper
                ' with ConnectionString, unlike the other lookups here.
                DT = ExecuteDatatable(SQL, Nothing, Nothing)

                If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                    RowHeader = DT.Rows(0)
                    ComprobanteBookInfo = GetComprobante(RowHeader)
                    ' Carries the caller's ComprobanteBookId over to the mapped result, as the
                    ' other single-book lookups do.
                    ComprobanteBookInfo.ComprobanteBookId = ComprobanteInfo.ComprobanteBookId
                End If
            End If


            Return ComprobanteBookInfo

        Catch ex As System.Exception
            Throw New System.Exception(String.Format("Ocurrio un error al Cargar Comprobante. . {0}", ex.Message))
        End Try

    End Function


    ''' <summary>
    ''' Convenience overload that opens its own transaction on ConnectionString and hands it to the
    ''' overload taking a transaction.
    ''' </summary>
    Public Function GetComprobanteByUuidFecha(ByVal UUID As String, ByVal Fecha As Date) As CLS_ComprobanteInfo
        ' The Using block disposes the transaction object once the inner call returns or throws.
        Using Transaction As CLS_SqlCommandWithTransaction = New CLS_SqlCommandWithTransaction(ConnectionString)
            Return GetComprobanteByUuidFecha(UUID, Fecha, Transaction)
        End Using
    End Function

    ''' <summary>
    ''' Doubles every single quote so a value can sit inside a quoted SQL string literal; for
    ''' example O'Neil becomes O''Neil.
    ''' </summary>
    Private Shared Function EscapeSqlValue(ByVal Value As String) As String
        ' Nothing passes straight through, and String.Format then renders it as empty text inside
        ' the template.
        If Value Is Nothing Then Return Nothing
        Return Value.Replace("'", "''")
    End Function

#End Region


End Class
End Namespace

' Looks up vouchers (comprobantes) kept in per-period header tables and returns them either as
' CLS_ComprobanteInfo objects or as raw DataTables. Some methods resolve a single header table
' through CLS_MAESTRA from a book name or id. Others find every candidate table by name, either
' with a LIKE over SysObjects or with a listing query, and then build one SELECT per table. They
' join those SELECTs with a union constant and run them as one statement. Rows become objects
' through GetComprobante, and filter values are embedded as SQL literals after their single quotes
' are doubled.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text

Imports LORVAVEX.LogicLayer
Imports LORVAVEX.PROCNASA.Funciones
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.LogicLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace DataLayer
    Partial Public Class CLS_ComprobanteDAO
        Inherits CLS_BaseDataObject
#Region " Busquedas especializadas "

        ''' <summary>
        ''' GetComprobanteByUuidFecha
        ''' </summary>
        ''' <param name="UUID"></param>
        ''' <param name="Fecha"></param>
        ''' <param name="Transaction"></param>
        ''' <return></return>
        Public Function GetComprobanteByUuidFecha(ByVal UUID As String, _
             ByVal Fecha As Date, _
             ByVal Transaction As LORVAVEX.PROCNASA.DataAccess.CLS_SqlCommandWithTransaction) As CLS_ComprobanteInfo

            ' Stays Nothing when no table or row matches, so callers must handle a Nothing result
            ' rather than an exception for "not found".
            Dim oComprobanteInfo As CLS_ComprobanteInfo = Nothing

            Try

                ' An empty or Nothing UUID is rejected up front. The resulting exception is then
                ' caught below and rethrown with the method prefix.
                If (Not String.IsNullOrEmpty(UUID)) Then
                    ' In SQL Server LIKE, a bare underscore matches any single character, so [_]
                    ' forces a literal underscore. Only the year and the zero-padded month vary,
                    ' so Fecha's day and time are ignored. For example, year 2023 and month 3
                    ' produce the pattern MF[_]%[_]2023[_]03[_]H.
                    Dim strSQL As String = _
                        String.Format("Select Name from SysObjects where Name like 'MF[_]%[_]" _
                                      & "{0}" _
                                      & "[_]{1}[_]H' order by Name desc", _
                                      Fecha.Year, Fecha.Month.ToString().PadLeft(2, "0"c))
                    ' Runs on the caller's transaction, so the lookup sees uncommitted work done
                    ' in that same transaction.
                    Dim dtBooks As DataTable = Transaction.ExecuteDatable(strSQL)

                    Dim sbSQLComprobantes As New StringBuilder

                    ' With no matching tables the builder stays empty, so no second query runs and
                    ' Nothing is returned.
                    If (Not dtBooks Is Nothing AndAlso _
                        dtBooks.Rows.Count > 0) Then
                        For Each row As DataRow In dtBooks.Rows
                            ' Each table name found becomes one SELECT. Names that are empty after
                            ' ToString are skipped without breaking the union chain.
                            If (Not String.IsNullOrEmpty(row("Name").ToString)) Then

                                ' The union keyword is placed only between SELECTs and never
                                ' before the first one; the check relies on the builder still
                                ' being empty on the first pass.
                                If (Not String.IsNullOrEmpty(sbSQLComprobantes.ToString.Trim)) Then
                                    sbSQLComprobantes.AppendLine(General.CONST_SQL_UNION)
                                End If

                                ' Cancelled rows (Cancelado=0 excluded) are filtered out in every
                                ' table. The same column list is used in every branch, which keeps
                                ' the union's columns aligned.
                                sbSQLComprobantes.AppendLine(String.Format("Select {0} from {1} Where Cancelado=0 and {2}='{3}'", _
                                                                           GetComprobanteFieldList(False), _
                                                                           row("Name").ToString.Trim, _
                                                                           "UUID", _
                                                                           sqlEscape(UUID)))

                            End If
                        Next
                    End If

                    ' Empty means no table name qualified, so the database is not queried a second
                    ' time.
                    If (Not String.IsNullOrEmpty(sbSQLComprobantes.ToString.Trim)) Then
                        Dim dtComprobante As DataTable = Transaction.ExecuteDatable(sbSQLComprobantes.ToString)

                        If (Not dtComprobante Is Nothing AndAlso dtComprobante.Rows.Count > 0) Then
                            ' Only the first row of the combined result is used. There is no ORDER
                            ' BY on the union, so if several tables hold the UUID, which one wins
                            ' is left to the database.
                            oComprobanteInfo = GetComprobante(dtComprobante.Rows(0))
                        End If
                    End If

                Else
                    Throw New Exception(CONST_PARAMETROS_INCORRECTOS)
                End If

            Catch ex As Exception
                ' The original exception is replaced by one whose message starts with the method
                ' name, and the text is also echoed to the console.
                Dim msgError As String = String.Format("GetComprobanteByUuidFecha : {0}", ex.Message)
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try

            Return oComprobanteInfo

        End Function


        ''' <summary>
        ''' Retorna un comprobante dado el UUID y el libro del comprobante
        ''' </summary>
        ''' <param name="ComprobanteInfo"></param>
        ''' <param name="Book_Name"></param>
        ''' <return></return>
        Public Function GetComprobanteByUUID(ByVal ComprobanteInfo As CLS_ComprobanteInfo, ByVal Book_Name As String) As CLS_ComprobanteInfo

            Dim retComprobanteInfo As CLS_ComprobanteInfo = Nothing

            Try
                ' The book id and the header table name are resolved separately from the same
                ' Book_Name, using two helper objects that share this DAO's connection string.
                Dim oBLConfBloq As New CLS_Conf_Bloq With {.ConnectionString = Me.ConnectionString}
                Dim ComprobanteBookId As Integer = oBLConfBloq.GetBookId(Book_Name)
                Dim oDALMaestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                ' Nothing in this method checks whether this lookup returned a table name before
                ' it is placed in the SQL.
                Dim HBookName As String = oDALMaestra.GetHeaderTableName(Book_Name)

                ' The match requires both UUID and EmisorRFC, with single quotes doubled. Unlike
                ' the other lookups in this class, it applies no Cancelado filter, so a cancelled
                ' row can be returned. A Nothing ComprobanteInfo fails here with a null reference
                ' that the Catch wraps.
                Dim strSQL As String = String.Format("Select * from {0} Where UUID='{1}' and EmisorRFC='{2}'", _
                                                     HBookName, Replace(ComprobanteInfo.UUID, "'", "''"), Replace(ComprobanteInfo.EmisorRFC, "'", "''"))

                Dim dtDatos As DataTable = Me.ExecuteDatatable(strSQL, Nothing, Nothing)

                ' Returns Nothing when the query yields no table or no rows.
                If (Not dtDatos Is Nothing) Then
                    If (dtDatos.Rows.Count > 0) Then
                        Dim row As DataRow = dtDatos.Rows(0)
                        retComprobanteInfo = GetComprobante(row)
                        ' The returned object carries the ComprobanteBookId looked up from
                        ' Book_Name, whatever GetComprobante read from the row.
                        retComprobanteInfo.ComprobanteBookId = ComprobanteBookId
                    End If
                End If

            Catch ex As Exception
                ' Prefixes the method name to the message of any failure, including failures in
                ' the two lookups of the book id and the header table name.
                Throw New Exception(String.Format("GetComprobanteByUUID: {0}", ex.Message))
            End Try

            Return retComprobanteInfo

        End Function
#End Region


#Region "Requerimiento 93"


        ''' <summary>
        ''' Retorna el LibroId, Nombre, Fecha de primer y última operación y el saldo de los comprobantes que al menos tengan una operación 
        ''' antes de la <paramref name="FechaCorte"/>
        ''' </summary>
        ''' <param name="FechaCorte">Fecha hasta la que se requiere obtener los libros que contiene comprobantes con cuando menos una operación anterior a dicha fecha</param>
        ''' <return>Datatable con uno ó mas registros enlistados en la coleccion Rows</return>
        Public Function GetComprobantesHastaLaFecha( _
            ByVal FechaCorte As Date) As DataTable

            ' Lists the distinct ComprobanteBookId values, aliased as Name. Each value is then
            ' used below as a bracketed table name in the per-book subquery.
            Dim sql As String = "Select ComprobanteBookId as Name from Comprobante Group by ComprobanteBookId"
            ' There is no Try here, so database errors reach the caller unwrapped.
            Dim retValue As DataTable = SqlHelper.ExecuteDatatable(sql, ConnectionString)

            Dim sbSQLComprobante As New StringBuilder

            If (Not retValue Is Nothing) Then
                If (retValue.Rows.Count > 0) Then
                    For Each row As DataRow In retValue.Rows
                        If (Not String.IsNullOrEmpty(row("Name").ToString)) Then

                            ' Same union-joining rule as the other builders: the separator is
                            ' inserted only between SELECTs.
                            If (Not String.IsNullOrEmpty(sbSQLComprobante.ToString.Trim)) Then
                                sbSQLComprobante.AppendLine(General.CONST_SQL_UNION)
                            End If

                            ' Each book contributes one row: its id as Name, the Min and Max
                            ' DateTimeId from Comprobante, and Saldo. Saldo is computed from that
                            ' book's table up to the cutoff as the type-1 amounts minus the type-2
                            ' amounts. For example, type-1 rows of 100 and 50 and a type-2 row of
                            ' 30 give a Saldo of 120. The outer filter keeps Comprobante rows
                            ' dated on or before FechaCorte whose CancelledDateTimeId is not
                            ' before it.
                            sbSQLComprobante.AppendLine(String.Format("Select Top 1 '{0}' as Name, Min(DateTimeId) as FechaPrimerOperacion, " _
                                                                      & "Max(DateTimeId) as FechaUltimaOperacion ," _
                                                                      & "(Select SUM(CASE WHEN d.OperationType=1 THEN d.FolioAmount ELSE 0 END) - " _
                                                                      & "SUM(CASE WHEN d.OperationType=2 THEN d.FolioAmount ELSE 0 END) FROM " _
                                                                      & "(select DebitOrCredit,FolioAmount,OperationType from " _
                                                                      & "[{0}] " _
                                                                      & "Where DateTimeId <= '{1}') d) as Saldo " _
                                                                      & "From Comprobante Where DateTimeId <= '{1}' and CancelledDateTimeId >= '{1}'", _
                                                                      row("Name").ToString.Trim, _
                                                                      FechaCorte.ToString(CONST_FORMATO_FECHA_COMPLETA)))

                        End If
                    Next
                End If
            End If

            ' Stays Nothing when no book ids were found, so callers get Nothing rather than an
            ' empty table in that case.
            Dim dtFinal As DataTable = Nothing
            If (sbSQLComprobante.ToString.Trim <> String.Empty) Then
                dtFinal = SqlHelper.ExecuteDatatable(sbSQLComprobante.ToString, ConnectionString)
            End If

            Return dtFinal

        End Function


#End Region


#Region " Busqueda avanzada "

        ''' <summary>
        ''' Retorna una coleccion de comprobantes segun el filtro especificado.
        ''' </summary>
        ''' <param name="ComprobanteInfo">Comprobante con los datos por los cuales se filtrara la lista</param>
        ''' <return>Coleccion con los comprobantes que cumplan con el filtro</return>
        ''' <remarks>
        ''' Se agrega filtro por Folio, uuid, Departamento
        ''' </remarks>
        Public Function FindBy(ByVal ComprobanteInfo As CLS_ComprobanteInfo) As List(Of CLS_ComprobanteInfo)

            ' Stays Nothing when the header table cannot be resolved. It becomes a list, possibly
            ' empty, once the query has run.
            Dim retComprobantes As List(Of CLS_ComprobanteInfo) = Nothing
            Dim BookName As String = String.Empty

            Try

                ' A Nothing filter skips everything and lands in the Else branch, which throws.
                If (Not ComprobanteInfo Is Nothing) Then

                    ' A freshly constructed instance holds the default value of every property. A
                    ' field becomes a condition only if the caller changed it from that default,
                    ' so fields left untouched add no filter.
                    Dim Clon As New CLS_ComprobanteInfo

                    ' Crea la cadena de SQL para obtener los comprobantes que cumplan con el filtro
                    Dim sbComprobantes As New System.Text.StringBuilder("Where ")

                    ' String fields are compared case-insensitively against the defaults, and
                    ' numeric fields are compared with <>. Each field that differs adds one
                    ' CONST_SQL_CONDICION_AND fragment, with its value escaped where it is text.
                    With ComprobanteInfo

                        ' Crea filtros para Folio y Emisor 
                        If String.Compare(ComprobanteInfo.Email, Clon.Email, True) <> 0 Then
                            sbComprobantes.Append(String.Format(CONST_SQL_CONDICION_AND, "Email", sqlEscape(.Email)))
                        End If
                        ' Numeric values are formatted straight into the condition without
                        ' escaping.
                        If (Not ComprobanteInfo.FolioNumber = Clon.FolioNumber) Then
                            sbComprobantes.Append(String.Format(CONST_SQL_CONDICION_AND, "FolioNumber", .FolioNumber))
                        End If
                        If String.Compare(ComprobanteInfo.FolioSeries, Clon.FolioSeries, True) <> 0 Then
                            sbComprobantes.Append(String.Format(CONST_SQL_CONDICION_AND, "FolioSeries", sqlEscape(.FolioSeries)))
                        End If
                        If (ComprobanteInfo.OperationBookId <> Clon.OperationBookId) Then
                            sbComprobantes.Append(String.Format(CONST_SQL_CONDICION_AND, "OperationBookId", .OperationBookId))
                        End If
                        If (ComprobanteInfo.OperationId <> Clon.OperationId) Then
                            sbComprobantes.Append(String.Format(CONST_SQL_CONDICION_AND, "OperationId", .OperationId))
                        End If
                        If (ComprobanteInfo.OperationType <> Clon.OperationType) Then
                            sbComprobantes.Append(String.Format(CONST_SQL_CONDICION_AND, "OperationType", .OperationType))
                        End If
                        If String.Compare(ComprobanteInfo.ReceptorName, Clon.ReceptorName, True) <> 0 Then
                            sbComprobantes.Append(String.Format(CONST_SQL_CONDICION_AND, "ReceptorName", sqlEscape(.ReceptorName)))
                        End If
                        If String.Compare(ComprobanteInfo.ReceptorRfc, Clon.ReceptorRfc, True) <> 0 Then
                            sbComprobantes.Append(String.Format(CONST_SQL_CONDICION_AND, "ReceptorRfc", sqlEscape(.ReceptorRfc)))
                        End If
                        If (ComprobanteInfo.SerieId <> Clon.SerieId) Then
                            sbComprobantes.Append(String.Format(CONST_SQL_CONDICION_AND, "SerieId", .SerieId))
                        End If

                        If String.Compare(ComprobanteInfo.UUID, Clon.UUID, True) <> 0 Then
                            sbComprobantes.Append(String.Format(CONST_SQL_CONDICION_AND, "UUID", Replace(.UUID, "'", "''")))
                        End If

                        ' The property EmisorClave is matched against a column named ClaveEmisor,
                        ' which differs from the property name.
                        If String.Compare(ComprobanteInfo.EmisorClave, Clon.EmisorClave, True) <> 0 Then
                            sbComprobantes.Append(String.Format(CONST_SQL_CONDICION_AND, "ClaveEmisor", sqlEscape(.EmisorClave)))
                        End If

                        If String.Compare(ComprobanteInfo.EmisorRFC, Clon.EmisorRFC, True) <> 0 Then
                            sbComprobantes.Append(String.Format(CONST_SQL_CONDICION_AND, "EmisorRFC", sqlEscape(.EmisorRFC)))
                        End If

                        If String.Compare(ComprobanteInfo.EmisorName, Clon.EmisorName, True) <> 0 Then
                            sbComprobantes.Append(String.Format(CONST_SQL_CONDICION_AND, "EmisorName", sqlEscape(.EmisorName)))
                        End If

                        If String.Compare(ComprobanteInfo.Moneda, Clon.Moneda, True) <> 0 Then
                            sbComprobantes.Append(String.Format(CONST_SQL_CONDICION_AND, "Moneda", sqlEscape(.Moneda)))
                        End If

                        If String.Compare(ComprobanteInfo.Departamento, Clon.Departamento, True) <> 0 Then
                            sbComprobantes.Append(String.Format(CONST_SQL_CONDICION_AND, "Departamento", sqlEscape(.Departamento)))
                        End If

                    End With

                    ' The target book is always the one for the month of InvoiceDate, even if
                    ' InvoiceDate was left at its default.
                    Dim shYear As String = Format(ComprobanteInfo.InvoiceDate.Year, "0000")

                    Dim sMonth As String
                    ' Pads the month to two digits: month 7 gives "07", while month 11 stays "11".
                    ' Combined with the year, this gives names such as
                    ' <CONST_NOMBRE_LIBRO_COMPROBANTE>_2023_07.
                    sMonth = IIf(ComprobanteInfo.InvoiceDate.Month < 10, String.Format("0{0}", ComprobanteInfo.InvoiceDate.Month), ComprobanteInfo.InvoiceDate.Month.ToString())
                    BookName = String.Format("{0}_{1}_{2}", CONST_NOMBRE_LIBRO_COMPROBANTE, shYear, sMonth)

                    Dim oDALMaestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                    ' If the book has no header table, the query is skipped and the method returns
                    ' Nothing without raising an error.
                    Dim HTableName As String = oDALMaestra.GetHeaderTableName(BookName)
                    If Not String.IsNullOrEmpty(HTableName) Then
                        Dim strSQL As String = String.Format(CONST_SQL_BUSQUEDA, HTableName, sbComprobantes.ToString)
                        Dim dtDatos As DataTable = Me.ExecuteDatatable(strSQL, Nothing, Nothing)

                        ' The list is created before the query result is checked, so a query with
                        ' no matches returns an empty list rather than Nothing.
                        retComprobantes = New List(Of CLS_ComprobanteInfo)

                        If (Not dtDatos Is Nothing) Then
                            If (dtDatos.Rows.Count > 0) Then
                                For Each row As DataRow In dtDatos.Rows
                                    retComprobantes.Add(GetComprobante(row))
                                Next
                            End If
                        End If

                    End If

                Else
                    ' This is raised only for a Nothing filter. It is caught just below and
                    ' rethrown with the FindBy prefix.
                    Throw New Exception(String.Format(CONST_NO_EXISTE_LIBRO_COMPROBANTE_NOMBRE, BookName))
                End If

            Catch ex As Exception

                ' Every failure in FindBy, including the thrown message above, is echoed to the
                ' console and rethrown as a new exception.
                Dim msgError As String = String.Format("FindBy : {0}", ex.Message)
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try

            Return retComprobantes

        End Function

#End Region

#Region "Comprobantes nuevos "

#Region "1)  Revisión de TimbradoServiceLayer para el alta/modificación de comprobantes en Guardata"

#Region "1.a)  Agregar método GetComprobanteAsTable en la capa de DAO User Story 2)"


        ''' <summary>
        ''' Retorna el comprobante indicado
        ''' </summary>
        ''' <param name="ComprobanteInfo"></param>
        ''' <return></return>
        ''' <remarks>
        ''' Si existe el comprobante retorna sus datos en un datatable
        ''' </remarks>
        Public Function GetComprobanteAsTable(ByVal ComprobanteInfo As CLS_ComprobanteInfo) As DataTable

            Dim strSQL As String
            Dim dtResult As DataTable = Nothing

            Try
                Dim oDALMaestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                ' The header table is chosen by ComprobanteBookId, so that property must be set on
                ' the argument. A Nothing argument raises a null reference, which is rethrown
                ' unchanged.
                Dim HTableName As String = oDALMaestra.GetHeaderTableName(ComprobanteInfo.ComprobanteBookId)
                ' In VB, the = comparison treats Nothing as equal to String.Empty, so a missing
                ' UUID falls through to the Id lookup.
                If Not ComprobanteInfo.UUID = String.Empty Then
                    strSQL = String.Format("Select * from {0} Where UUID='{1}' and Cancelado=0", HTableName, sqlEscape(ComprobanteInfo.UUID))
                    dtResult = ExecuteDatatable(strSQL, Nothing, Nothing)
                Else
                    ' The Id branch is used only when the UUID is empty. Both branches exclude
                    ' cancelled rows, and an empty table means no active match was found.
                    strSQL = String.Format("Select * from {0} Where Id={1} and Cancelado=0", HTableName, ComprobanteInfo.Id)
                    dtResult = ExecuteDatatable(strSQL, Nothing, Nothing)
                End If
                Return dtResult
            Catch ex As Exception
                ' Rethrows with Throw ex, so the caller sees the original exception type and
                ' message without a method prefix.
                Throw ex
            End Try
        End Function


#End Region

#End Region

#Region "2) 	Revisión TimbradoServiceLayer para obtener comprobantes recibidos para envío por correo electrónico"


#Region "2.a)      Agregar método GetComprobantesRecibidos en la capa de DAO para la obtención de comprobantes recibidos por FolioNumber"

        ''' <summary>
        ''' Retorna el comprobante recibido cuyo Folio coincida con el indicado
        ''' </summary>
        ''' <param name="FolioNumber"></param>
        ''' <return></return>
        ''' <remarks>
        ''' Si existe el comprobante retorna sus datos en un CLS_ComprobanteInfo.
        ''' </remarks>
        Public Function GetComprobanteRecibido(ByVal FolioNumber As String) As CLS_ComprobanteInfo

            Dim retComprobanteInfo As CLS_ComprobanteInfo = Nothing

            Try
                ' Only Nothing is rejected. An empty string passes this check and is searched as
                ' an empty folio.
                If (Not FolioNumber Is Nothing) Then
                    ' Unlike GetComprobanteByUuidFecha, there is no year or month in the pattern,
                    ' so every table matching MA[_]%[_]H is searched. This is done outside any
                    ' transaction, on this DAO's connection string.
                    Dim dtBooks As DataTable = SqlHelper.ExecuteDatatable("Select Name from SysObjects where Name like 'MA[_]%[_]H' order by Name desc", ConnectionString)
                    Dim sbSQLComprobantes As New StringBuilder

                    If (Not dtBooks Is Nothing) Then
                        If (dtBooks.Rows.Count > 0) Then
                            For Each row As DataRow In dtBooks.Rows
                                If (Not String.IsNullOrEmpty(row("Name").ToString)) Then

                                    If (Not String.IsNullOrEmpty(sbSQLComprobantes.ToString.Trim)) Then
                                        sbSQLComprobantes.AppendLine(General.CONST_SQL_UNION)
                                    End If

                                    ' FolioNumber is compared as a quoted string literal in every
                                    ' table, and cancelled rows are excluded.
                                    sbSQLComprobantes.AppendLine(String.Format("Select {0} from {1} Where Cancelado=0 and {2}='{3}'", _
                                                                               GetComprobanteFieldList(False), _
                                                                               row("Name").ToString.Trim, _
                                                                               "FolioNumber", _
                                                                               sqlEscape(FolioNumber)))

                                End If
                            Next
                        End If
                    End If

                    If (Not String.IsNullOrEmpty(sbSQLComprobantes.ToString.Trim)) Then
                        ' A single union statement covers all the matching tables, and 600 is
                        ' passed as a third argument to SqlHelper.ExecuteDatatable.
                        Dim dtComprobante As DataTable = SqlHelper.ExecuteDatatable(sbSQLComprobantes.ToString, ConnectionString, 600)

                        If (Not dtComprobante Is Nothing AndAlso dtComprobante.Rows.Count > 0) Then
                            ' Only the first row of the unordered union is returned, so a folio
                            ' present in several tables yields whichever row the database lists
                            ' first.
                            retComprobanteInfo = GetComprobante(dtComprobante.Rows(0))
                        End If
                    End If
                Else
                    Throw New Exception(CONST_PARAMETROS_INCORRECTOS)
                End If

            Catch ex As Exception
                Dim msgError As String = String.Format("GetComprobanteRecibido: {0}", ex.Message)
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try

            Return retComprobanteInfo

        End Function


#End Region

#Region "2.b)     Agregar método GetComprobantesRecibidos en la capa de DAO para la obtención de comprobantes recibidos por ComprobanteId"

        ''' <summary>
        ''' Retorna el comprobante recibido cuyo Id coincida con el indicado
        ''' </summary>
        ''' <param name="ComprobanteId"></param>
        ''' <return></return>
        ''' <remarks>
        ''' Si existe el comprobante retorna sus datos en un CLS_ComprobanteInfo.
        ''' </remarks>
        Public Function GetComprobanteRecibido(ByVal ComprobanteId As Integer) As CLS_ComprobanteInfo

            Dim retComprobanteInfo As CLS_ComprobanteInfo = Nothing

            Try
                ' Zero and negative ids are rejected before any query runs.
                If (ComprobanteId > 0) Then
                    Dim dtBooks As DataTable = SqlHelper.ExecuteDatatable("Select Name from SysObjects where Name like 'MA[_]%[_]H' order by Name desc", ConnectionString)
                    Dim sbSQLComprobantes As New StringBuilder

                    If (Not dtBooks Is Nothing) Then
                        If (dtBooks.Rows.Count > 0) Then
                            For Each row As DataRow In dtBooks.Rows
                                If (Not String.IsNullOrEmpty(row("Name").ToString)) Then

                                    If (Not String.IsNullOrEmpty(sbSQLComprobantes.ToString.Trim)) Then
                                        sbSQLComprobantes.AppendLine(General.CONST_SQL_UNION)
                                    End If

                                    ' Unlike the FolioNumber overload, this one passes True to
                                    ' GetComprobanteFieldList and matches ComprobanteId against
                                    ' the ImpresorFiscalId column, as a quoted literal.
                                    sbSQLComprobantes.AppendLine(String.Format("Select {0} from {1} Where Cancelado=0 and {2}='{3}'", _
                                                                               GetComprobanteFieldList(True), _
                                                                               row("Name").ToString.Trim, _
                                                                               "ImpresorFiscalId", _
                                                                               ComprobanteId))

                                End If
                            Next
                        End If
                    End If

                    If (Not String.IsNullOrEmpty(sbSQLComprobantes.ToString.Trim)) Then
                        Dim dtComprobante As DataTable = SqlHelper.ExecuteDatatable(sbSQLComprobantes.ToString, ConnectionString, 600)

                        If (Not dtComprobante Is Nothing AndAlso dtComprobante.Rows.Count > 0) Then
                            retComprobanteInfo = GetComprobante(dtComprobante.Rows(0))
                        End If
                    End If
                Else
                    Throw New Exception(CONST_PARAMETROS_INCORRECTOS)
                End If

            Catch ex As Exception
                Dim msgError As String = String.Format("GetComprobanteRecibido: {0}", ex.Message)
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try

            Return retComprobanteInfo

        End Function


#End Region

#End Region

#Region "3)    Revisión de componente CFDi para obtención de emisores"

#Region "3.a)      Agregar el método GetComprobantesEmitidos en el componente de ““consulta”” del  GuardataLogic.  Para el presente requerimiento basta con obtener los folios (identificadores del dato fiscal del cliente que se utiliza en el comprobante fiscal) de los comprobantes emitidos con una forma de pago LiqPro. User Story 4)"


        ''' <summary>
        ''' Retorna los comprobantes de honorarios emitidos de un cliente dado su RFC
        ''' </summary>
        ''' <param name="ClientRFC">Registro Federal de Contribuyentes de dicho cliente</param>
        ''' <return>Datatable con uno ó mas registros enlistados en la coleccion Rows</return>
        ''' <remarks>
        ''' Busca en el libro de Comprobantes emitidos
        ''' </remarks>
        Public Function GetComprobantesEmitidosTable(ByVal ClientRFC As String) As DataTable

            Try
                ' The first query lists the books, using their Id and Name columns. Each Name is
                ' then placed into the per-book RFC query below.
                Dim strSQL As String = String.Format(CONST_SQL_COMPROBANTES_EMITIDOS, CONST_NOMBRE_LIBRO_COMPROBANTE)
                Dim dtEmitidos As DataTable = ExecuteDatatable(strSQL, Nothing, Nothing)
                Dim strComprobantes As String = String.Empty
                Dim strUnion As String = CONST_SQL_UNION
                Dim ComprobantesCount As Integer
                ' The count decides where separators go. With three books, separators follow only
                ' the first and the second SELECT.
                ComprobantesCount = dtEmitidos.Rows.Count
                Dim i As Integer = 1
                For Each row As DataRow In dtEmitidos.Rows
                    Dim ComprobanteId As Integer = CInt(row("Id"))
                    Dim NumeroDeOrden As String = row("Name").ToString.Trim
                    ' ClientRFC has its single quotes doubled before being inserted into each
                    ' book's SELECT.
                    strComprobantes = strComprobantes & String.Format(CONST_SQL_COMPROBANTES_EMITIDOS_RFC, NumeroDeOrden, Replace(ClientRFC, "'", "''"))
                    ' The separator is a line break followed by the union keyword, and it is added
                    ' only while more books remain.
                    strComprobantes = strComprobantes & IIf(ComprobantesCount > i, String.Format("{0} {1}", vbCrLf, strUnion), String.Empty)
                    i = i + 1
                Next
                ' The ordering clause is appended once after the last SELECT, so it sorts the
                ' combined union. With no book rows, an empty table is returned.
                If String.IsNullOrEmpty(strComprobantes) Then
                    Return New DataTable()
                End If
                ' The ordering constant is appended once, after the final SELECT.
                strComprobantes = strComprobantes & vbCrLf & Space(1) & CONST_ORDENAMIENTO
                Return ExecuteDatatable(strComprobantes, Nothing, Nothing)

            Catch ex As Exception
                Throw ex
            End Try

        End Function


#End Region

#Region "3.b "


        ''' <summary>
        ''' Retorna los comprobantes emitidos en la fecha indicada
        ''' </summary>
        ''' <param name="Fecha"></param>
        ''' <return>Datatable con uno ó mas registros enlistados en la coleccion Rows</return>
        Public Function GetComprobantesEmitidosByFecha(ByVal Fecha As DateTime) As DataTable

            Try
                Dim strSQL As String = String.Format(CONST_SQL_COMPROBANTES_EMITIDOS, CONST_NOMBRE_LIBRO_COMPROBANTE)

                Dim dtEmitidos As DataTable = ExecuteDatatable(strSQL, Nothing, Nothing)
                Dim strComprobantes As String = String.Empty
                Dim strUnion As String = CONST_SQL_UNION
                Dim ComprobantesCount As Integer
                ComprobantesCount = dtEmitidos.Rows.Count
                Dim i As Integer = 1
                ' Subtracting the hours, minutes, seconds and milliseconds truncates Fecha to
                ' midnight. For example, 14:35:20.250 becomes 00:00:00.000 on the same day.
                Dim fechainicio As DateTime = Fecha.AddHours(-1 * Fecha.Hour)
                Dim fechafin As DateTime
                fechainicio = fechainicio.AddMinutes(-1 * fechainicio.Minute)
                fechainicio = fechainicio.AddSeconds(-1 * fechainicio.Second)
                fechainicio = fechainicio.AddMilliseconds(-1 * fechainicio.Millisecond)
                ' Adding 23:59:59.999 to that midnight gives the last millisecond of the same day,
                ' so the range covers exactly one calendar day.
                fechafin = fechainicio.AddHours(23)
                fechafin = fechafin.AddMinutes(59)
                fechafin = fechafin.AddSeconds(59)
                fechafin = fechafin.AddMilliseconds(999)

                ' The parts are joined without zero padding, in year/month/day order. For example,
                ' midnight becomes "0:0:0.0" after the date and the end becomes "23:59:59.999". A
                ' single-digit month or day therefore appears as one digit.
                Dim strFechaInicio As String = fechainicio.Year.ToString & "/" & fechainicio.Month.ToString() & "/" & fechainicio.Day.ToString() & " " & fechainicio.Hour.ToString() & ":" & fechainicio.Minute.ToString() & ":" & fechainicio.Second.ToString() & "." & fechainicio.Millisecond.ToString()
                Dim strFechaFin As String = fechafin.Year.ToString & "/" & fechafin.Month.ToString() & "/" & fechafin.Day.ToString() & " " & fechafin.Hour.ToString() & ":" & fechafin.Minute.ToString() & ":" & fechafin.Second.ToString() & "." & fechafin.Millisecond.ToString()

                For Each row As DataRow In dtEmitidos.Rows
                    Dim ComprobanteId As Integer = CInt(row("Id"))
                    Dim NumeroDeOrden As String = row("Name").ToString.Trim
                    ' Each book's SELECT receives the same start and end strings. The union
                    ' separators and the final ordering are applied exactly as in
                    ' GetComprobantesEmitidosTable.
                    strComprobantes = strComprobantes & String.Format(CONST_SQL_COMPROBANTES_EMITIDOS_FECHA, NumeroDeOrden, strFechaInicio, strFechaFin)
                    strComprobantes = strComprobantes & IIf(ComprobantesCount > i, String.Format("{0} {1}", vbCrLf, strUnion), String.Empty)
                    i = i + 1
                Next
                ' With no books listed, no query is built and an empty DataTable is returned
                ' instead of Nothing.
                If String.IsNullOrEmpty(strComprobantes) Then
                    Return New DataTable()
                End If
                strComprobantes = strComprobantes & vbCrLf & Space(1) & CONST_ORDENAMIENTO
                Return ExecuteDatatable(strComprobantes, Nothing, Nothing)

            Catch ex As Exception
                Throw ex
            End Try

        End Function


#End Region


#End Region


#End Region

    End Class
End Namespace

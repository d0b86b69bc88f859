' Reads invoice master records (CLS_gMaestraInfo) from a header table whose name is looked up at
' run time through CLS_MAESTRA, by month and year, by year alone, or by pending accounting state.
' Each query method first resolves the table name into the shared field hm, then builds SQL text
' around it, runs it with SqlHelper.ExecuteDatatable on Me.ConnectionString, and either returns
' the DataTable or maps each row with GetEntityObjects. The table-name lookup uses the connection
' in Me.ho, while the data queries use Me.ConnectionString, so both must be set before any call.
' The month/year methods always resolve the egR_CLIENTES table, while the year methods and the
' MISATIX query resolve the table for BookName. Most methods return Nothing when no table name or
' no rows are found, but the MISATIX query returns an empty list instead.
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.PROCNASA
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Namespace DataLayer
    Partial Public Class CLS_gMaestraDAL

        ''' <summary>
        ''' Devuelve un DataTable con los registros de esta tabla 
        ''' en la base de datos.
        ''' </summary>
        ''' <returns>DataTable</returns>
        ''' <remarks>Use esta función para obtener la lista de registros 
        ''' e insertarlos en el grid de visualización.</remarks>
        Public Function GetEntityObjectsbyMesAñoDt(ByVal Mes As String, ByVal Anio As Integer) As DataTable
            ' Every failure below, whether in the name lookup or in the query, is caught and
            ' rethrown as a new plain Exception that carries only the original message, so callers
            ' can't catch it by its original type.
            Try
                'Primero Obtener la tabla de detalles correspondiente a ña primer tabla para ese mes y año
                Dim maestra As New CLS_MAESTRA
                ' The header-table lookup runs on the connection held in Me.ho, while the data
                ' query further down uses Me.ConnectionString, so the two may point to different
                ' databases.
                maestra.ConnectionString = Me.ho
                ' hm is a class field, and every method in this file overwrites it, so it holds
                ' the result of the most recent lookup. This overload always uses the egR_CLIENTES
                ' table, whatever BookName holds.
                hm = maestra.GetHeaderTableName(LORVAVEX.MINETRA.CoreFoundation.eBOOK.ENUM_RecordType.egR_CLIENTES)
                ' Not binds more loosely than =, so this reads Not (IsNullOrEmpty(hm) = True).
                ' With no table name the query is skipped and the method falls through to Return
                ' Nothing.
                If Not String.IsNullOrEmpty(hm) = True Then
                    'Luego obtener los datos
                    Dim Query As New System.Text.StringBuilder
                    ' Column names come from the shared CLS_gMaestraInfo.fName definitions. Each
                    ' line ends with a comma except the MetodoDePago line, which runs straight
                    ' into FROM.
                    With Query
                        .AppendLine(String.Format("SELECT {0}, {1}, {2}, {3}, {4},", CLS_gMaestraInfo.fName.ID, CLS_gMaestraInfo.fName.AgrupacionId, CLS_gMaestraInfo.fName.Año, CLS_gMaestraInfo.fName.Cancelado, CLS_gMaestraInfo.fName.CanceladoContabilizado))
                        .AppendLine(String.Format("{0}, {1}, {2}, {3},", CLS_gMaestraInfo.fName.ClaveNomina, CLS_gMaestraInfo.fName.FechaFacturacion, CLS_gMaestraInfo.fName.FechaGeneracionPoliza, CLS_gMaestraInfo.fName.FechaPago))
                        .AppendLine(String.Format("{0}, {1}, {2}, {3}, {4},", CLS_gMaestraInfo.fName.FechaTimbrado, CLS_gMaestraInfo.fName.Folio, CLS_gMaestraInfo.fName.IdPDF, CLS_gMaestraInfo.fName.Informacion, CLS_gMaestraInfo.fName.IsValid))
                        .AppendLine(String.Format("{0}, {1}, {2}, {3}, {4},", CLS_gMaestraInfo.fName.Iva, CLS_gMaestraInfo.fName.Mes, CLS_gMaestraInfo.fName.Moneda, CLS_gMaestraInfo.fName.Origen, CLS_gMaestraInfo.fName.PeriodicidadPago))
                        .AppendLine(String.Format("{0}, {1}, {2}, {3}, {4},", CLS_gMaestraInfo.fName.PolizaGenerada, CLS_gMaestraInfo.fName.RazonSocialEmisor, CLS_gMaestraInfo.fName.RazonSocialReceptor, CLS_gMaestraInfo.fName.RFCEmisor, CLS_gMaestraInfo.fName.RFCReceptor))
                        .AppendLine(String.Format("{0}, {1}, {2}, {3}, {4},", CLS_gMaestraInfo.fName.Serie, CLS_gMaestraInfo.fName.Subtotal, CLS_gMaestraInfo.fName.TipoComprobante, CLS_gMaestraInfo.fName.TipoDeCambio, CLS_gMaestraInfo.fName.TipoNomina))


                        .AppendLine(String.Format("{0}, {1},", CLS_gMaestraInfo.fName.Total, CLS_gMaestraInfo.fName.uuid))
                        .AppendLine(String.Format("{0},", CLS_gMaestraInfo.fName.ISHPorcentaje))
                        .AppendLine(String.Format("{0},", CLS_gMaestraInfo.fName.ISHImporte))
                        .AppendLine(String.Format("{0},", CLS_gMaestraInfo.fName.VersionCFDI))
                        .AppendLine(String.Format("{0},", CLS_gMaestraInfo.fName.FormaDePago))
                        .AppendLine(String.Format("{0} ", CLS_gMaestraInfo.fName.MetodoDePago))
                        ' Mes is put inside a string literal, so its single quotes are doubled
                        ' first; for example, O'1 becomes 'O''1'. Anio is an Integer and is
                        ' formatted directly as a number.
                        .AppendLine(String.Format("FROM {0} WHERE Mes = '{1}' AND Año = {2}", hm, Replace(Mes, "'", "''"), Anio))
                    End With

                    Dim dt As DataTable = SqlHelper.ExecuteDatatable(Query.ToString, Me.ConnectionString)
                    'revisando que no sea Nothing la datatable
                    If dt Is Nothing = False Then
                        'revisando que tenga ROWS
                        If dt.Rows.Count > 0 Then
                            'Retornamos la tabla ya que no necesita convertirse a objeto
                            Return dt
                        End If
                    End If
                End If
            Catch ex As Exception
                ' The original exception's type and stack are not carried into the new Exception.
                Throw New Exception(ex.Message)
            End Try
            ' Reached when the table name is empty, the DataTable is Nothing or it has zero rows,
            ' so callers must test for Nothing rather than for an empty table.
            Return Nothing
        End Function

        ''' <summary>
        ''' Devuelve un DataTable con los registros de esta tabla 
        ''' en la base de datos.
        ''' </summary>
        ''' <returns>DataTable</returns>
        ''' <remarks>Use esta función para obtener la lista de registros 
        ''' e insertarlos en el grid de visualización.</remarks>
        Public Function GetEntityObjectsbyMesAñoDt(ByVal Mes As String, ByVal Anio As Integer, ByVal FieldName As CLS_gMaestraInfo.FieldNames) As DataTable
            ' Same as the overload above, but column names are read from the caller's FieldNames
            ' instance instead of the shared fName, so another column mapping can be supplied for
            ' the same set of columns.
            Try
                'Primero Obtener la tabla de detalles correspondiente a ña primer tabla para ese mes y año
                Dim maestra As New CLS_MAESTRA
                ' The lookup uses Me.ho, and the query at the end uses Me.ConnectionString.
                maestra.ConnectionString = Me.ho
                ' The table is still always egR_CLIENTES, and the result overwrites the shared hm
                ' field.
                hm = maestra.GetHeaderTableName(LORVAVEX.MINETRA.CoreFoundation.eBOOK.ENUM_RecordType.egR_CLIENTES)
                If Not String.IsNullOrEmpty(hm) = True Then
                    'Luego obtener los datos
                    Dim Query As New System.Text.StringBuilder
                    With Query
                        .AppendLine(String.Format("SELECT {0}, {1}, {2}, {3}, {4},", FieldName.ID, FieldName.AgrupacionId, FieldName.Año, FieldName.Cancelado, FieldName.CanceladoContabilizado))
                        .AppendLine(String.Format("{0}, {1}, {2}, {3},", FieldName.ClaveNomina, FieldName.FechaFacturacion, FieldName.FechaGeneracionPoliza, FieldName.FechaPago))
                        .AppendLine(String.Format("{0}, {1}, {2}, {3}, {4},", FieldName.FechaTimbrado, FieldName.Folio, FieldName.IdPDF, FieldName.Informacion, FieldName.IsValid))
                        .AppendLine(String.Format("{0}, {1}, {2}, {3}, {4},", FieldName.Iva, FieldName.Mes, FieldName.Moneda, FieldName.Origen, FieldName.PeriodicidadPago))
                        .AppendLine(String.Format("{0}, {1}, {2}, {3}, {4},", FieldName.PolizaGenerada, FieldName.RazonSocialEmisor, FieldName.RazonSocialReceptor, FieldName.RFCEmisor, FieldName.RFCReceptor))
                        .AppendLine(String.Format("{0}, {1}, {2}, {3}, {4},", FieldName.Serie, FieldName.Subtotal, FieldName.TipoComprobante, FieldName.TipoDeCambio, FieldName.TipoNomina))


                        .AppendLine(String.Format("{0}, {1},", FieldName.Total, FieldName.uuid))
                        .AppendLine(String.Format("{0},", FieldName.ISHPorcentaje))
                        .AppendLine(String.Format("{0},", FieldName.ISHImporte))
                        .AppendLine(String.Format("{0},", FieldName.VersionCFDI))
                        .AppendLine(String.Format("{0},", FieldName.FormaDePago))
                        .AppendLine(String.Format("{0} ", FieldName.MetodoDePago))
                        ' Mes quotes are doubled for the literal, and Anio goes in as a plain
                        ' number.
                        .AppendLine(String.Format("FROM {0} WHERE Mes = '{1}' AND Año = {2}", hm, Replace(Mes, "'", "''"), Anio))
                    End With

                    Dim dt As DataTable = SqlHelper.ExecuteDatatable(Query.ToString, Me.ConnectionString)
                    'revisando que no sea Nothing la datatable
                    If dt Is Nothing = False Then
                        'revisando que tenga ROWS
                        If dt.Rows.Count > 0 Then
                            'Retornamos la tabla ya que no necesita convertirse a objeto
                            Return dt
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            ' Returns Nothing for an empty table name, a Nothing table or zero rows.
            Return Nothing
        End Function

        ''' <summary>
        ''' Devuelve una lista de Entities ligados a registros de esta tabla 
        ''' en la base de datos.
        ''' </summary>
        ''' <returns>List(Of CLS_gMaestraInfo)</returns>
        ''' <remarks>Use esta función para obtener la lista de registros 
        ''' e insertarlos en el grid de visualización.</remarks>
        Public Function GetEntityObjectsbyAño(ByVal Anio As Integer) As List(Of CLS_gMaestraInfo)
            ' Failures are rethrown as a plain Exception that keeps only the message.
            Try
                'Primero Obtener la tabla de detalles correspondiente a ña primer tabla para ese año
                Dim MaestraDT As DataTable = Me.GetDTbyAño(Anio)
                ' A Nothing table and an empty table both lead to Return Nothing below, never to
                ' an empty list.
                If MaestraDT Is Nothing = False Then
                    If MaestraDT.Rows.Count > 0 Then
                        Dim lst As New List(Of CLS_gMaestraInfo)
                        For Each row As DataRow In MaestraDT.Rows
                            ' Each row is mapped with the one-argument GetEntityObjects, and the
                            ' list keeps the DataTable's row order.
                            lst.Add(Me.GetEntityObjects(row))
                        Next
                        Return lst
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            ' Nothing here means no rows for that year.
            Return Nothing
        End Function

        ''' <summary>
        ''' Devuelve una lista de Entities ligados a registros de esta tabla 
        ''' en la base de datos.
        ''' </summary>
        ''' <returns>List(Of CLS_gMaestraInfo)</returns>
        ''' <remarks>Use esta función para obtener la lista de registros 
        ''' e insertarlos en el grid de visualización.</remarks>
        Public Function GetEntityObjectsbyAño(ByVal Anio As Integer, ByVal FieldName As CLS_gMaestraInfo.FieldNames) As List(Of CLS_gMaestraInfo)
            Try
                'Primero Obtener la tabla de detalles correspondiente a ña primer tabla para ese año
                Dim MaestraDT As DataTable = Me.GetDTbyAño(Anio, FieldName)
                If MaestraDT Is Nothing = False Then
                    If MaestraDT.Rows.Count > 0 Then
                        Dim lst As New List(Of CLS_gMaestraInfo)
                        For Each row As DataRow In MaestraDT.Rows
                            ' The two-argument GetEntityObjects reads each row using the caller's
                            ' FieldNames.
                            lst.Add(Me.GetEntityObjects(row, FieldName))
                        Next
                        Return lst
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Selects every column of the BookName header table for one year and returns the
        ''' DataTable, or Nothing when the table name or the rows are missing.
        ''' </summary>
        Public Function GetDTbyAño(ByVal Anio As Integer) As DataTable
            Try
                'Obtener el nombre de la tabla de detalles
                Dim maestra As New CLS_MAESTRA
                ' The lookup runs on Me.ho and sets the shared hm field.
                maestra.ConnectionString = Me.ho
                hm = maestra.GetHeaderTableName(BookName)
                If Not String.IsNullOrEmpty(hm) = True Then
                    ' SELECT * returns every column, unlike the explicit lists in the month
                    ' methods. The ORDER BY column comes from this instance's own FieldName
                    ' member, not from a parameter.
                    Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE Año = {1} ORDER BY {2} ASC", hm, Anio, Me.FieldName.Año), Me.ConnectionString)
                    If dt Is Nothing = False Then
                        If dt.Rows.Count > 0 Then
                            Return dt
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Overload that builds the same SELECT * query by year but with no ORDER BY clause, so
        ''' rows come back in whatever order the server gives.
        ''' </summary>
        Public Function GetDTbyAño(ByVal Anio As Integer, ByVal FieldName As CLS_gMaestraInfo.FieldNames) As DataTable
            Try
                'Obtener el nombre de la tabla de detalles
                Dim maestra As New CLS_MAESTRA
                maestra.ConnectionString = Me.ho
                hm = maestra.GetHeaderTableName(BookName)
                If Not String.IsNullOrEmpty(hm) = True Then
                    ' Only hm and Anio go into the SQL text.
                    Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE Año = {1}", hm, Anio), Me.ConnectionString)
                    If dt Is Nothing = False Then
                        If dt.Rows.Count > 0 Then
                            Return dt
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Loads the egR_CLIENTES rows that are neither cancelled nor marked as cancelled-accounted
        ''' and whose Folio is not 'ARBOLITO', mapped to entities. It is Overridable, so derived
        ''' classes can replace the selection.
        ''' </summary>
        Public Overridable Function GetEntityObjectsNoContablilizadas() As List(Of CLS_gMaestraInfo)
            Try
                'Primero Obtener la tabla de detalles correspondiente a ña primer tabla
                Dim maestra As New CLS_MAESTRA
                ' The lookup runs on Me.ho, and the query runs on Me.ConnectionString.
                maestra.ConnectionString = Me.ho
                hm = maestra.GetHeaderTableName(ENUM_RecordType.egR_CLIENTES)
                If Not String.IsNullOrEmpty(hm) = True Then
                    'Luego obtener los datos
                    Dim Query As New System.Text.StringBuilder
                    ' The column names in this WHERE are literal text and do not come from fName
                    ' or FieldNames, so they must match the physical table.
                    Query.AppendLine(String.Format("SELECT * FROM {0}", hm))
                    Query.AppendLine("WHERE Cancelado = 0")
                    Query.AppendLine("AND CanceladoContabilizado = 0")
                    Query.AppendLine("AND Folio <> 'ARBOLITO'")

                    Dim dt As DataTable = SqlHelper.ExecuteDatatable(Query.ToString, Me.ConnectionString)
                    'revisando que no sea Nothing la datatable
                    If dt Is Nothing = False Then
                        'revisando que tenga ROWS
                        If dt.Rows.Count > 0 Then
                            Dim lst As New List(Of CLS_gMaestraInfo)
                            For Each row As DataRow In dt.Rows
                                ' Each row is mapped with the one-argument GetEntityObjects.
                                lst.Add(GetEntityObjects(row))
                            Next
                            Return lst
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            ' Nothing means either no table name or no matching rows.
            Return Nothing
        End Function


        ''' <summary>
        ''' Builds a month/year query on the BookName header table with a fixed column list
        ''' (optionally XML), restricted to the Origen values given and to extra filters tied to the
        ''' current user's initials, and maps rows with the caller's FieldNames. On no table name or
        ''' no rows it returns an empty list, not Nothing.
        ''' </summary>
        Public Function GetEntityObjectsbyMesAño_MISATIX(ByVal Mes As String, ByVal Anio As Integer, ByVal IncludeXML As Boolean, ByVal FieldName As CLS_gMaestraInfo.FieldNames, Optional ByVal Origen As String = "'Clientes','Proveedores','Recibos de Nómina'") As List(Of CLS_gMaestraInfo)
            Try
                'Primero Obtener la tabla de detalles correspondiente a ña primer tabla para ese mes y año
                Dim maestra As New CLS_MAESTRA
                ' The lookups use Me.ho, and the data query uses Me.ConnectionString.
                maestra.ConnectionString = Me.ho
                hm = maestra.GetHeaderTableName(BookName)

                ' The provider table name is compared with hm further down to choose the ORDER BY
                ' column.
                Dim _TableName_02 As String = maestra.GetHeaderTableName(ENUM_RecordType.egR_PROVEEDORES)
                Dim _TableNamePagos As String = maestra.GetHeaderTableName(ENUM_RecordType.egR_PAGOS)
                Dim _TableNameGastos As String = maestra.GetHeaderTableName(ENUM_RecordType.egR_GASTOS)

                Dim cmd As New StringBuilder
                ' The three strings combine into FiltroFinal: SerieFolio holds conditions that
                ' each end in " AND ", and _Filtro holds the origin test plus an optional series
                ' test.
                Dim _Filtro, SerieFolio, FiltroFinal As String
                'Revisando que el header tenga un valor 
                If Not String.IsNullOrEmpty(hm) = True Then
                    ' The initials are quote-doubled because they are placed inside SQL string
                    ' literals in both count queries and both filters.
                    Dim Iniciales As String = Replace([GLOBAL].gUsuario.Iniciales, "'", "''")

                    ' Together with the IN list in the WHERE clause, which is ANDed with it, this
                    ' restricts the results to 'Clientes' rows, and only when the Origen argument
                    ' includes 'Clientes'.
                    _Filtro = String.Format("{0} In('Clientes')", FieldName.Origen)

                    SerieFolio = String.Format("{0}<>'BECO' AND ", FieldName.Origen)

                    ' Counts matching initials in the users table on the system connection rather
                    ' than on Me.ConnectionString. Only when at least one user row exists does it
                    ' add a condition that excludes rows whose series equals the initials.
                    If CInt(SqlHelper.ExecuteScalar(String.Format("SELECT COUNT(Iniciales) FROM " & CLS_gUsuariosInfo.TableName & " WHERE (Iniciales = '{0}')", Iniciales), [GLOBAL].CONFIG.SystemConnectionString)) > 0 Then
                        _Filtro = _Filtro + String.Format(" AND {0}<>'{1}'", FieldName.Serie, Iniciales)
                    End If


                    ' AndAlso short-circuits, so the second count query only runs when the
                    ' caller's Folio column name differs, ignoring case, from fName.Folio. When it
                    ' runs and finds the initials, rows whose Sucursal equals the initials are
                    ' also excluded.
                    If String.Compare(FieldName.Folio, CLS_gMaestraInfo.fName.Folio, True) <> 0 AndAlso CInt(SqlHelper.ExecuteScalar(String.Format("SELECT COUNT(Iniciales) FROM " & CLS_gUsuariosInfo.tName.TableName & " WHERE Iniciales = '{0}'", Iniciales), [GLOBAL].CONFIG.SystemConnectionString)) > 0 Then
                        SerieFolio = SerieFolio + String.Format("{0}<>'{1}' AND ", FieldName.Sucursal, Iniciales)
                    End If

                    'Añadiendo el Filtro de serie y folio
                    FiltroFinal = String.Format(" AND ({0}{1})", SerieFolio, _Filtro)

                    ' Column order mirrors the month methods, plus AcuseCancelado, Descuento,
                    ' MontoPago, Observaciones1 to 5 and numOrden.
                    With cmd
                        .AppendLine(String.Format("SELECT {0}, {1}, {2}, {3}, {4},", FieldName.ID, FieldName.AgrupacionId, FieldName.Año, FieldName.Cancelado, FieldName.CanceladoContabilizado))
                        .AppendLine(String.Format("{0}, {1}, {2}, {3},", FieldName.ClaveNomina, FieldName.FechaFacturacion, FieldName.FechaGeneracionPoliza, FieldName.FechaPago))
                        .AppendLine(String.Format("{0}, {1}, {2}, {3}, {4},", FieldName.FechaTimbrado, FieldName.Folio, FieldName.IdPDF, FieldName.Informacion, FieldName.IsValid))
                        .AppendLine(String.Format("{0}, {1}, {2}, {3}, {4},", FieldName.Iva, FieldName.Mes, FieldName.Moneda, FieldName.Origen, FieldName.PeriodicidadPago))
                        .AppendLine(String.Format("{0}, {1}, {2}, {3}, {4},", FieldName.PolizaGenerada, FieldName.RazonSocialEmisor, FieldName.RazonSocialReceptor, FieldName.RFCEmisor, FieldName.RFCReceptor))
                        .AppendLine(String.Format("{0}, {1}, {2}, {3}, {4},", FieldName.Serie, FieldName.Subtotal, FieldName.TipoComprobante, FieldName.TipoDeCambio, FieldName.TipoNomina))

                        .AppendLine(String.Format("{0}, {1},", FieldName.Total, If(Me.hm = _TableName_02, "", "") & FieldName.uuid))
                        .AppendLine(String.Format("{0},", FieldName.AcuseCancelado))
                        .AppendLine(String.Format("{0},", FieldName.Descuento))
                        .AppendLine(String.Format("{0}, {1},", FieldName.ISHPorcentaje, FieldName.ISHImporte))
                        .AppendLine(String.Format("{0},", FieldName.VersionCFDI))
                        .AppendLine(String.Format("{0},", FieldName.FormaDePago))
                        .AppendLine(String.Format("{0} ", FieldName.MetodoDePago))
                        ' From here on, each column line starts with a comma, so the optional XML
                        ' column can be appended without leaving a dangling comma before FROM.
                        .AppendLine(String.Format(",{0} ", FieldName.MontoPago))
                        .AppendLine(String.Format(",{0} ", FieldName.Observaciones1))
                        .AppendLine(String.Format(",{0} ", FieldName.Observaciones2))
                        .AppendLine(String.Format(",{0} ", FieldName.Observaciones3))
                        .AppendLine(String.Format(",{0} ", FieldName.Observaciones4))
                        .AppendLine(String.Format(",{0} ", FieldName.Observaciones5))

                        .AppendLine(String.Format(",{0} ", FieldName.numOrden))
                        ' The XML column is only selected when IncludeXML is True.
                        If IncludeXML Then
                            .AppendLine(String.Format(",{0} ", FieldName.XML))
                        End If
                        .AppendLine(String.Format("FROM [{0}]", hm))
                        ' Columns in the WHERE are qualified with the table name. The Origen text
                        ' is rebuilt by ListaOrigenSql into an IN list, and the month literal is
                        ' quote-doubled.
                        .AppendLine(String.Format("WHERE {0}.{3} = '{1}' AND {0}.{4} = {2} AND {0}.{5} In ({6}){7}", hm, Replace(Mes, "'", "''"), Anio, FieldName.Mes, FieldName.Año, FieldName.Origen, ListaOrigenSql(Origen), FiltroFinal))
                        ' Sorts by Folio when the header table is the provider table, and
                        ' otherwise by the uuid column name from fName. Both are qualified with
                        ' the provider table name.
                        .AppendLine(String.Format(" ORDER BY {0}.{1}", _TableName_02, If(Me.hm = _TableName_02, "Folio", CLS_gMaestraInfo.fName.uuid)))
                    End With

                    'Guardando la tabla datos 
                    Dim dt As DataTable = SqlHelper.ExecuteDatatable(cmd.ToString, Me.ConnectionString, 900)

                    'revisando que no sea Nothing la datatable
                    If dt Is Nothing = False AndAlso dt.Rows.Count > 0 Then
                        'Creando la lista de objetos CLS_gMaestraInfo
                        Dim listCLS As New List(Of Core.EntityObjects.CLS_gMaestraInfo)

                        ' Rows are mapped with the caller's FieldNames, so the column names read
                        ' must match those selected above.
                        For Each row As DataRow In dt.Rows
                            listCLS.Add(GetEntityObjects(row, FieldName))
                        Next
                        Return listCLS
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            'Si no ha DT regresamos un lista vacias para que el ciclo no truene
            Return New List(Of CLS_gMaestraInfo)
        End Function

        ''' <summary>
        ''' Parses text made of single-quoted SQL literals separated by commas or whitespace, and
        ''' rebuilds it so that only re-escaped quoted values reach the IN clause. For example,
        ''' "'Clientes', 'O''Brien'" becomes "'Clientes','O''Brien'". Anything outside quotes other
        ''' than commas and whitespace, such as Clientes with no quotes, throws ArgumentException.
        ''' </summary>
        Private Shared Function ListaOrigenSql(ByVal Origen As String) As String
            Dim valores As New List(Of String)
            ' A Nothing argument is treated as empty text, which yields no values and an empty
            ' return string.
            Dim texto As String = If(Origen, String.Empty)
            Dim i As Integer = 0
            While i < texto.Length
                Dim c As Char = texto(i)
                ' Separators are skipped one character at a time, so repeated commas or spaces are
                ' accepted, and two literals with only a space between them still count as two
                ' values.
                If Char.IsWhiteSpace(c) OrElse c = ","c Then
                    i += 1
                ElseIf c = "'"c Then
                    Dim valor As New StringBuilder
                    Dim cerrado As Boolean = False
                    i += 1
                    While i < texto.Length
                        If texto(i) = "'"c Then
                            ' Inside a literal, a doubled quote stands for one quote character in
                            ' the value, matching SQL escaping; for example, 'a''b' gives a'b.
                            If i + 1 < texto.Length AndAlso texto(i + 1) = "'"c Then
                                valor.Append("'"c)
                                i += 2
                            Else
                                ' A single quote not followed by another closes the literal.
                                cerrado = True
                                i += 1
                                Exit While
                            End If
                        Else
                            valor.Append(texto(i))
                            i += 1
                        End If
                    End While
                    ' Reaching the end of the text while still inside a literal means the quote
                    ' was never closed.
                    If Not cerrado Then
                        Throw New ArgumentException("La lista de orígenes no tiene un formato válido.", "Origen")
                    End If
                    ' The unescaped value is escaped again and wrapped in quotes, so every output
                    ' item has balanced quotes.
                    valores.Add("'" & Replace(valor.ToString, "'", "''") & "'")
                Else
                    ' Any other character outside a literal makes the whole list invalid.
                    Throw New ArgumentException("La lista de orígenes no tiene un formato válido.", "Origen")
                End If
            End While
            Return String.Join(",", valores)
        End Function

        ''' <summary>
        ''' Reports whether a record with this UUID exists. The lookup result must be non-Nothing
        ''' and have an ID above zero; a returned object with ID 0 counts as absent.
        ''' </summary>
        Public Overridable Function ExistComprobante(ByVal UUID As String) As Boolean
            Try
                Dim _info As CLS_gMaestraInfo = GetEntityObjectsByUUID(UUID)
                If Not _info Is Nothing AndAlso _info.ID > 0 Then
                    Return True
                End If
                Return False
            Catch ex As Exception
                ' Failures from the lookup are rethrown as a plain Exception that carries only the
                ' message.
                Throw New Exception(ex.Message)
            End Try

        End Function
    End Class
End Namespace

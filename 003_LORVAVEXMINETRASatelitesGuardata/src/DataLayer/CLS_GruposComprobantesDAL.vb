' Reads and writes the rows that tie a comprobante UUID to a group-name id for a given month and
' year, in a table whose physical name is looked up at call time from the book key
' gGruposComprobantes. Each method first resolves that name (through CLS_MAESTRA, or
' Functions.GetHeaderTableName in the conn overloads) and does nothing when the name is empty,
' returning Nothing, False or 0. Reads build SQL text with String.Format, run it through
' SqlHelper, and map each DataRow via GetEntityObjectFromDataRow. Inserts and updates instead hand
' column/value lists to Functions.InsertinBook and UpdateinBook, addressed by book name. Two
' report methods join this table with the group-name and group-type books to summarise groups for
' a month.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports System.Text

Namespace DataLayer

    ''' <summary>
    ''' Most methods wrap any error in a plain Exception carrying only the original message, so
    ''' callers can catch only Exception, not the original type; the Delete(gMaestraId, GroupNameId)
    ''' and Delete(GroupNameId, conn) overloads instead swallow errors and return 0.
    ''' </summary>
    Public Class CLS_GruposComprobantesDAL

#Region "Attributes"

        ''' <summary>
        ''' Logical book key, not a table name; it is turned into the physical table name on every
        ''' call and is passed as-is to InsertinBook and UpdateinBook.
        ''' </summary>
        Public Const m_BookName As String = "gGruposComprobantes"
        ''' <summary>
        ''' Holds only the most recent table-name lookup; every method that reads it assigns it
        ''' first, so no method depends on a value left by an earlier call.
        ''' </summary>
        Private m_TableName As String = String.Empty
        ''' <summary>
        ''' Supplies the column names used in the SQL text and in row mapping, so a renamed column
        ''' only needs changing in the FieldNames type.
        ''' </summary>
        Private m_FieldName As New EntityObjects.CLS_GruposComprobantesInfo.FieldNames
        ''' <summary>
        ''' Stays Nothing unless the constructor finds a configured system connection string or a
        ''' caller sets ConnectionString.
        ''' </summary>
        Private m_ConnectionString As String

#End Region

#Region "Properties"

        Public Property ConnectionString As String
            Get
                Return Me.m_ConnectionString
            End Get
            Set(value As String)
                Me.m_ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Overridable, and every method resolves its table through Me.BookName, so a subclass
        ''' overriding this redirects all lookups, inserts and updates to another book.
        ''' </summary>
        Public Overridable ReadOnly Property BookName As String
            Get
                Return m_BookName
            End Get
        End Property

        Public Overridable ReadOnly Property [FieldName]() As EntityObjects.CLS_GruposComprobantesInfo.[FieldNames]
            Get
                Return m_FieldName
            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Copies the global system connection string only when it is non-blank; otherwise the
        ''' caller must set ConnectionString before any data call.
        ''' </summary>
        Sub New()
            If Not String.IsNullOrWhiteSpace(PROCNASA.[GLOBAL].CONFIG.SystemConnectionString) Then
                Me.ConnectionString = PROCNASA.[GLOBAL].CONFIG.SystemConnectionString
            End If
        End Sub

        ''' <summary>
        ''' Returns True when a row links this UUID to this group id, False when no row matches or
        ''' the table name cannot be resolved.
        ''' </summary>
        Public Function ExistInGroup(ByVal UUID As String, ByVal GroupNameId As Integer) As Boolean
            Try
                Dim oMaestra As New CLS_MAESTRA With {.ConnectionString = Me.m_ConnectionString}
                Me.m_TableName = oMaestra.GetHeaderTableName(Me.BookName)
                If Not String.IsNullOrEmpty(Me.m_TableName) Then
                    ' The query selects the escaped UUID back as a literal, so a match yields that
                    ' text and no match yields no value; doubling single quotes keeps a UUID such
                    ' as a'b inside the literal as 'a''b', and a Nothing UUID becomes an empty
                    ' string.
                    Dim result As Object = SqlHelper.ExecuteScalar(String.Format("SELECT N'{1}' FROM [{0}] WHERE [UUID] = '{1}' AND [GruposNombreId] = '{2}'", Me.m_TableName, If(UUID, String.Empty).Replace("'", "''"), GroupNameId, [FieldName].[UUID], [FieldName].[GruposNombreId]), Me.ConnectionString)
                    ' A missing scalar and an empty string both read as no match, so an empty UUID
                    ' gives False even when a row exists.
                    If Not String.IsNullOrEmpty(CStr(result)) Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Lists each distinct group id present in the table; it returns Nothing, not an empty
        ''' list, when there are no rows or no table, so callers must test for Nothing.
        ''' </summary>
        Public Function GetDistinctGroup() As List(Of Integer)
            Try
                Dim oMaestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                Me.m_TableName = oMaestra.GetHeaderTableName(Me.BookName)
                If Not String.IsNullOrEmpty(Me.m_TableName) Then
                    Dim sb As New StringBuilder
                    ' DISTINCT plus GROUP BY on the same column both collapse duplicates; the NOT
                    ' NULL filter means every returned row converts with CInt.
                    sb.AppendLine(String.Format("SELECT DISTINCT [{0}] FROM", FieldName.GruposNombreId))
                    sb.AppendLine("[" & Me.m_TableName & "]")
                    sb.AppendLine(String.Format("WHERE [{0}] IS NOT NULL", FieldName.GruposNombreId))
                    sb.AppendLine(String.Format("GROUP BY [{0}]", FieldName.GruposNombreId))
                    Dim dt As DataTable = SqlHelper.ExecuteDatatable(sb.ToString, Me.ConnectionString)
                    If dt IsNot Nothing Then
                        If dt.Rows.Count > 0 Then
                            Dim result As New List(Of Integer)
                            For Each dr As DataRow In dt.Rows
                                If Not IsDBNull(dr(0)) Then
                                    result.Add(CInt(dr(0)))
                                End If
                            Next
                            Return result
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Maps one row to an entity; a column that is DBNull leaves that property at its default,
        ''' and a column absent from the row makes the indexer throw. RFC and Monto are not read
        ''' here, so entities loaded through this class keep default values for those two even
        ''' though Insert and Update write them.
        ''' </summary>
        Private Function GetEntityObjectFromDataRow(ByVal dr As DataRow) As EntityObjects.CLS_GruposComprobantesInfo
            Try
                Dim oGruposComprobantesInfo As New EntityObjects.CLS_GruposComprobantesInfo
                With oGruposComprobantesInfo
                    If Not IsDBNull(dr(FieldName.Id)) Then
                        .Id = CInt(dr(FieldName.Id))
                    End If
                    If Not IsDBNull(dr(FieldName.gMaestraId)) Then
                        .gMaestraId = CInt(dr(FieldName.gMaestraId))
                    End If
                    If Not IsDBNull(dr(FieldName.UUID)) Then
                        .UUID = CStr(dr(FieldName.UUID))
                    End If
                    If Not IsDBNull(dr(FieldName.GruposNombreId)) Then
                        .GruposNombreId = CInt(dr(FieldName.GruposNombreId))
                    End If
                    If Not IsDBNull(dr(FieldName.Mes)) Then
                        .Mes = CStr(dr(FieldName.Mes))
                    End If
                    If Not IsDBNull(dr(FieldName.Año)) Then
                        .Año = CInt(dr(FieldName.Año))
                    End If
                End With
                Return oGruposComprobantesInfo
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns every row for one year and month, or Nothing when none match or the table name
        ''' is empty.
        ''' </summary>
        Public Function GetEntityObjectsByMonthYear(Anio As Integer, Mes As String) As List(Of EntityObjects.CLS_GruposComprobantesInfo)
            Try
                Dim oMaestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                Me.m_TableName = oMaestra.GetHeaderTableName(Me.BookName)
                If Not String.IsNullOrEmpty(Me.m_TableName) Then
                    ' Both values are written as quoted literals: Anio = 5 and Mes = x'y produce
                    ' WHERE [Año] = '5' AND [Mes] = 'x''y', relying on the database to convert the
                    ' quoted year to the column's type.
                    Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE [{1}] = '{2}' AND [{3}] = '{4}'", Me.m_TableName, FieldName.Año, Anio, FieldName.Mes, If(Mes, String.Empty).Replace("'", "''")), Me.ConnectionString)
                    If dt IsNot Nothing Then
                        If dt.Rows.Count > 0 Then
                            Dim result As New List(Of EntityObjects.CLS_GruposComprobantesInfo)
                            For Each dr As DataRow In dt.Rows
                                result.Add(Me.GetEntityObjectFromDataRow(dr))
                            Next
                            Return result
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Loads the whole table with no filter; the result size grows with every stored link, and
        ''' an empty table gives Nothing.
        ''' </summary>
        Public Function GetEntityObjects() As List(Of EntityObjects.CLS_GruposComprobantesInfo)
            Try
                Dim oMaestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                Me.m_TableName = oMaestra.GetHeaderTableName(Me.BookName)
                If Not String.IsNullOrEmpty(Me.m_TableName) Then
                    Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}]", Me.m_TableName), Me.ConnectionString)
                    If dt IsNot Nothing Then
                        If dt.Rows.Count > 0 Then
                            Dim result As New List(Of EntityObjects.CLS_GruposComprobantesInfo)
                            For Each dr As DataRow In dt.Rows
                                result.Add(Me.GetEntityObjectFromDataRow(dr))
                            Next
                            Return result
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns all rows for one group id, or Nothing when that group has none.
        ''' </summary>
        Public Function GetEntityObjectByGroupId(ByVal GroupId As Integer) As List(Of EntityObjects.CLS_GruposComprobantesInfo)
            Try
                Dim oMaestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                Me.m_TableName = oMaestra.GetHeaderTableName(Me.BookName)
                If Not String.IsNullOrEmpty(Me.m_TableName) Then
                    ' The integer group id is quoted, so GroupId = 7 becomes [GruposNombreId] =
                    ' '7' and the database converts it when comparing.
                    Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE [{1}] = '{2}'", Me.m_TableName, FieldName.GruposNombreId, GroupId), Me.ConnectionString)
                    If dt IsNot Nothing Then
                        If dt.Rows.Count > 0 Then
                            Dim result As New List(Of EntityObjects.CLS_GruposComprobantesInfo)
                            For Each dr As DataRow In dt.Rows
                                result.Add(Me.GetEntityObjectFromDataRow(dr))
                            Next
                            Return result
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Builds the seven column values from the entity and inserts them into the book; numbers
        ''' are sent as their ToString text tagged FieldType.Number, strings as-is, and Id is left
        ''' out so the insert does not set it.
        ''' </summary>
        Public Function Insert(ByVal GruposComprobantesInfo As EntityObjects.CLS_GruposComprobantesInfo) As Integer
            Try
                If GruposComprobantesInfo IsNot Nothing Then
                    With GruposComprobantesInfo

                        Dim Values As New List(Of CLS_FieldValues)
                        Values.Add(New CLS_FieldValues(FieldName.gMaestraId, .gMaestraId.ToString, FieldType.Number))
                        Values.Add(New CLS_FieldValues(FieldName.UUID, .UUID, FieldType.String))
                        Values.Add(New CLS_FieldValues(FieldName.GruposNombreId, .GruposNombreId.ToString, FieldType.Number))
                        Values.Add(New CLS_FieldValues(FieldName.Mes, .Mes, FieldType.String))
                        Values.Add(New CLS_FieldValues(FieldName.Año, .Año.ToString, FieldType.Number))
                        Values.Add(New CLS_FieldValues(FieldName.RFC, .RFC, FieldType.String))
                        Values.Add(New CLS_FieldValues(FieldName.Monto, .Monto.ToString, FieldType.Number))

                        Dim oMaestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                        Me.m_TableName = oMaestra.GetHeaderTableName(Me.BookName)
                        ' The resolved table name is used only as a gate; InsertinBook receives
                        ' the book name, and its return value is passed straight back, with 0 when
                        ' the entity is Nothing or the table cannot be resolved.
                        If Not String.IsNullOrWhiteSpace(Me.m_TableName) Then
                            Return Functions.InsertinBook(Me.BookName, Values, Nothing, Me.ConnectionString)
                        End If
                    End With
                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return 0
        End Function
        ''' <summary>
        ''' Same insert as the overload above, but against the given connection string instead of
        ''' ConnectionString; here RFC and Monto are named by literal strings rather than FieldName
        ''' members.
        ''' </summary>
        Public Function Insert(ByVal GruposComprobantesInfo As EntityObjects.CLS_GruposComprobantesInfo, conn As String) As Integer
            Try
                If GruposComprobantesInfo IsNot Nothing Then
                    With GruposComprobantesInfo

                        Dim Values As New List(Of CLS_FieldValues)
                        Values.Add(New CLS_FieldValues(FieldName.gMaestraId, .gMaestraId.ToString, FieldType.Number))
                        Values.Add(New CLS_FieldValues(FieldName.UUID, .UUID, FieldType.String))
                        Values.Add(New CLS_FieldValues(FieldName.GruposNombreId, .GruposNombreId.ToString, FieldType.Number))
                        Values.Add(New CLS_FieldValues(FieldName.Mes, .Mes, FieldType.String))
                        Values.Add(New CLS_FieldValues(FieldName.Año, .Año.ToString, FieldType.Number))
                        Values.Add(New CLS_FieldValues("RFC", .RFC, FieldType.String))
                        Values.Add(New CLS_FieldValues("Monto", .Monto.ToString, FieldType.Number))

                        Dim oMaestra As New CLS_MAESTRA With {.ConnectionString = conn}
                        ' The table name for the gate is resolved on conn through Functions, so
                        ' this overload works whether or not the instance's own ConnectionString
                        ' is set.
                        Me.m_TableName = Functions.GetHeaderTableName(Me.BookName, conn)
                        If Not String.IsNullOrWhiteSpace(Me.m_TableName) Then
                            Return Functions.InsertinBook(Me.BookName, Values, Nothing, conn)
                        End If
                    End With
                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return 0
        End Function

        ''' <summary>
        ''' Writes the same seven columns as Insert over the row identified by the entity's Id; 0
        ''' comes back when the entity is Nothing or the table name is empty.
        ''' </summary>
        Public Function Update(ByVal GruposComprobantesInfo As EntityObjects.CLS_GruposComprobantesInfo) As Integer
            Try
                If GruposComprobantesInfo IsNot Nothing Then
                    With GruposComprobantesInfo
                        Dim Values As New List(Of CLS_FieldValues)
                        Values.Add(New CLS_FieldValues(FieldName.gMaestraId, .gMaestraId.ToString, FieldType.Number))
                        Values.Add(New CLS_FieldValues(FieldName.UUID, .UUID, FieldType.String))
                        Values.Add(New CLS_FieldValues(FieldName.GruposNombreId, .GruposNombreId.ToString, FieldType.Number))
                        Values.Add(New CLS_FieldValues(FieldName.Mes, .Mes, FieldType.String))
                        Values.Add(New CLS_FieldValues(FieldName.Año, .Año.ToString, FieldType.Number))
                        Values.Add(New CLS_FieldValues(FieldName.RFC, .RFC, FieldType.String))
                        Values.Add(New CLS_FieldValues(FieldName.Monto, .Monto.ToString, FieldType.Number))

                        Dim oMaestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                        Me.m_TableName = oMaestra.GetHeaderTableName(Me.BookName)
                        If Not String.IsNullOrWhiteSpace(Me.m_TableName) Then
                            ' Id goes as a separate argument rather than in the value list, so it
                            ' selects the row and is not itself overwritten.
                            Return Functions.UpdateinBook(Me.BookName, Values, Nothing, .Id, Me.ConnectionString)
                        End If
                    End With
                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return 0
        End Function
        ''' <summary>
        ''' Same update as the overload above, resolved and executed on conn, with RFC and Monto
        ''' named by literal strings.
        ''' </summary>
        Public Function Update(ByVal GruposComprobantesInfo As EntityObjects.CLS_GruposComprobantesInfo, conn As String) As Integer
            Try
                If GruposComprobantesInfo IsNot Nothing Then
                    With GruposComprobantesInfo
                        Dim Values As New List(Of CLS_FieldValues)
                        Values.Add(New CLS_FieldValues(FieldName.gMaestraId, .gMaestraId.ToString, FieldType.Number))
                        Values.Add(New CLS_FieldValues(FieldName.UUID, .UUID, FieldType.String))
                        Values.Add(New CLS_FieldValues(FieldName.GruposNombreId, .GruposNombreId.ToString, FieldType.Number))
                        Values.Add(New CLS_FieldValues(FieldName.Mes, .Mes, FieldType.String))
                        Values.Add(New CLS_FieldValues(FieldName.Año, .Año.ToString, FieldType.Number))
                        Values.Add(New CLS_FieldValues("RFC", .RFC, FieldType.String))
                        Values.Add(New CLS_FieldValues("Monto", .Monto.ToString, FieldType.Number))

                        Dim oMaestra As New CLS_MAESTRA With {.ConnectionString = conn}
                        Me.m_TableName = Functions.GetHeaderTableName(Me.BookName, conn)
                        If Not String.IsNullOrWhiteSpace(Me.m_TableName) Then
                            Return Functions.UpdateinBook(Me.BookName, Values, Nothing, .Id, conn)
                        End If
                    End With
                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return 0
        End Function

        Public Function Delete(ByVal Id As Integer) As Integer
            Try
                Dim oMaestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                Me.m_TableName = oMaestra.GetHeaderTableName(Me.BookName)
                If Not String.IsNullOrEmpty(Me.m_TableName) Then
                    ' Format slots are out of order on purpose: {2} is the Id column name and {1}
                    ' the quoted Id value, so Id = 12 yields WHERE [Id] = '12'.
                    Return CInt(SqlHelper.ExecuteScalar(String.Format("DELETE FROM [{0}] WHERE [{2}] = '{1}'; SELECT @@ROWCOUNT", Me.m_TableName, Id, FieldName.Id), Me.ConnectionString, 0))
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return 0
        End Function

        ''' <summary>
        ''' Removes the link rows for one master id within one group; with no table name, or on any
        ''' error, it falls through and returns the Integer default 0.
        ''' </summary>
        Public Function Delete(ByVal gMaestraId As Integer, GroupNameId As Integer) As Integer
            Try
                Dim oMaestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                Me.m_TableName = oMaestra.GetHeaderTableName(Me.BookName)
                If Not String.IsNullOrEmpty(Me.m_TableName) Then
                    ' Slots {3} and {4} are the column names and {1} and {2} their quoted values,
                    ' so gMaestraId = 3 and GroupNameId = 9 give [gMaestraId] = '3' AND
                    ' [GruposNombreId] = '9'.
                    Return CInt(SqlHelper.ExecuteScalar(String.Format("DELETE FROM [{0}] WHERE [{3}] = '{1}' AND [{4}] = '{2}'; SELECT @@ROWCOUNT", Me.m_TableName, gMaestraId, GroupNameId, [FieldName].gMaestraId, [FieldName].GruposNombreId), Me.ConnectionString, 0))
                End If
            Catch
            End Try
        End Function

        ''' <summary>
        ''' Removes every row of one group on the given connection; the table name is also resolved
        ''' on conn, and failures or an empty name return 0.
        ''' </summary>
        Public Function Delete(ByVal GroupNameId As Integer, ByVal conn As String) As Integer
            Try
                Dim oMaestra As New CLS_MAESTRA With {.ConnectionString = conn}
                Me.m_TableName = oMaestra.GetHeaderTableName(Me.BookName)
                If Not String.IsNullOrEmpty(Me.m_TableName) Then
                    Return CInt(SqlHelper.ExecuteScalar(String.Format("DELETE FROM [{0}] WHERE [{1}] = '{2}'; SELECT @@ROWCOUNT", Me.m_TableName, FieldName.GruposNombreId, GroupNameId), conn, 0))
                End If
            Catch
            End Try
        End Function


        Public Function GetGruposInfoDt(ByVal Mes As String, ByVal Año As Integer) As DataTable
            Try
                Dim oMaestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                Dim oGrupoComprobantes = oMaestra.GetHeaderTableName(Me.BookName)
                ' All three books must resolve to table names before the join is built, because
                ' each one supplies a table in the FROM clause.
                Dim oGrupoNombres = oMaestra.GetHeaderTableName(eBOOK.Book.gGruposNombres)
                Dim oGrupoTiposComprobantes = oMaestra.GetHeaderTableName(eBOOK.Book.gGruposTiposComprobantes)

                If Not String.IsNullOrEmpty(oGrupoComprobantes) Then
                    If Not String.IsNullOrEmpty(oGrupoNombres) AndAlso Not String.IsNullOrEmpty(oGrupoTiposComprobantes) Then
                        Dim sb As New StringBuilder
                        sb.AppendLine(" SELECT")
                        sb.AppendLine(" GruposComprobantes.[GruposNombreId], GruposNombres.[Grupo], COUNT(GruposComprobantes.[GruposNombreId]) Total")
                        sb.AppendLine(" FROM")
                        sb.AppendLine(String.Format(" [{0}] GruposTiposComprobantes", oGrupoTiposComprobantes))
                        sb.AppendLine(String.Format(" INNER JOIN [{0}] GruposComprobantes ON GruposTiposComprobantes.[GruposNombreId] = GruposComprobantes.[GruposNombreId]", oGrupoComprobantes))
                        sb.AppendLine(String.Format(" INNER JOIN [{0}] GruposNombres ON GruposComprobantes.[GruposNombreId] = GruposNombres.Id", oGrupoNombres))
                        sb.AppendLine(String.Format(" WHERE GruposComprobantes.[Mes] = '{0}' AND GruposComprobantes.[Año] = '{1}' AND (GruposTiposComprobantes.[TipoComprobante] = 'I' OR GruposTiposComprobantes.[TipoComprobante] = 'E')", If(Mes, String.Empty).Replace("'", "''"), Año))
                        sb.AppendLine(" GROUP BY GruposComprobantes.[GruposNombreId], GruposNombres.[Grupo]")
                        Dim dt As DataTable = SqlHelper.ExecuteDatatable(sb.ToString, Me.ConnectionString)

                        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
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
        ''' Overridable so a subclass can supply its own query; the Satellite flag chooses which
        ''' name and type books are joined with this table for the given month and year.
        ''' </summary>
        Public Overridable Function GetGruposInfoBySatellite(ByVal Mes As String, ByVal Año As Integer, ByVal Satellite As Integer) As DataTable
            Try
                Dim oMaestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
                ' Only Satellite = 1 adds the _Satellite suffix; any other value, including 0 or
                ' 2, uses the plain book keys, while this table's own book key is never suffixed.
                Dim Complemento As String = If(Satellite = 1, "_Satellite", String.Empty)
                Dim oGrupoComprobantes = oMaestra.GetHeaderTableName(Me.BookName)
                Dim oGrupoNombres = oMaestra.GetHeaderTableName(eBOOK.Book.gGruposNombres + Complemento)
                Dim oGrupoTiposComprobantes = oMaestra.GetHeaderTableName(eBOOK.Book.gGruposTiposComprobantes + Complemento)

                If Not String.IsNullOrEmpty(oGrupoComprobantes) Then
                    If Not String.IsNullOrEmpty(oGrupoNombres) AndAlso Not String.IsNullOrEmpty(oGrupoTiposComprobantes) Then
                        Dim sb As New StringBuilder
                        sb.AppendLine(String.Format(" SELECT{0}", Complemento))
                        sb.AppendLine(String.Format(" Max(GruposNombres.[Id]) AS [GruposNombreId], GruposNombres.[Grupo], {0} AS [Consecutivo]{0}", Complemento))
                        sb.AppendLine(String.Format(" FROM{0}", Complemento))
                        sb.AppendLine(String.Format(" [{0}] GruposTiposComprobantes", oGrupoTiposComprobantes))
                        sb.AppendLine(String.Format(" INNER JOIN [{0}] GruposComprobantes ON GruposTiposComprobantes.[GruposNombreId] = GruposComprobantes.[GruposNombreId]{1}", oGrupoComprobantes, Complemento))
                        sb.AppendLine(String.Format(" INNER JOIN [{0}] GruposNombres ON GruposComprobantes.[GruposNombreId] = GruposNombres.Id{1}", oGrupoNombres, Complemento))
                        sb.AppendLine(String.Format(" WHERE GruposComprobantes.[Mes] = '{0}' AND GruposComprobantes.[Año] = '{1}' AND GruposTiposComprobantes.[TipoComprobante] IN ('I', 'E'){2}", If(Mes, String.Empty).Replace("'", "''"), Año, Complemento))
                        sb.AppendLine(" GROUP BY GruposComprobantes.[GruposNombreId], GruposNombres.[Grupo]")
                        Dim dt As DataTable = SqlHelper.ExecuteDatatable(sb.ToString, Me.ConnectionString)

                        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                            Return dt
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function

#End Region

    End Class

End Namespace

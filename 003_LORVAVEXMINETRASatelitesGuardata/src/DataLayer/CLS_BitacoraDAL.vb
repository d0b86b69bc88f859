' Reads and writes entries of the "gBitacora" book, mapping table rows to CLS_BitacoraInfo objects
' and back. Every data method first asks CLS_MAESTRA for the book's table name using the
' connection string. It stores that name in m_BookTableName and does its work only when the name
' is non-empty, otherwise returning Nothing or 0. Reads run SQL built with String.Format through
' SqlHelper and map each row with GetEntityObjects. Inserts and updates hand a list of
' CLS_FieldValues to InsertinBook or UpdateinBook. Overloads that take a FieldNames argument use
' it as the column keys in place of the instance's own.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
''' <summary>
''' BookName and FieldName are Overridable, so a subclass can redirect the table lookup and column
''' keys; the Insert and Update overloads that take FieldNames pass the m_BookName constant instead
''' of BookName.
''' </summary>
Public Class CLS_BitacoraDAL
    ''' <summary>
    ''' Holds the same text BookName returns; only the FieldNames overloads of Insert and Update use
    ''' this constant directly.
    ''' </summary>
    Public Const m_BookName As String = "gBitacora"

    ''' <summary>
    ''' Every data method overwrites this from GetHeaderTableName before reading it. Its value is
    ''' therefore whatever the most recent call on this instance resolved, and an empty result makes
    ''' that method return Nothing or 0.
    ''' </summary>
    Private m_BookTableName As String = String.Empty

    ''' <summary>
    ''' Held as Object and cast back in the FieldName property; its members are the column keys for
    ''' the single-argument mapping and for the Insert and Update overloads without a FieldNames
    ''' argument.
    ''' </summary>
    Private m_FieldName As Object = New LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_BitacoraInfo.FieldNames

    Sub New()
        ' When the global system connection string is blank, ConnectionString stays Nothing and
        ' must be assigned before any data method runs, since each passes it to CLS_MAESTRA and
        ' SqlHelper.
        If (Not String.IsNullOrWhiteSpace(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)) Then
            Me.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End If
    End Sub

    Private m_ConnectionString As String
    Public Property ConnectionString() As String
        Get
            Return Me.m_ConnectionString
        End Get
        Set(ByVal value As String)
            Me.m_ConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' This is the name every data method passes to GetHeaderTableName, including the overloads
    ''' that later give m_BookName to InsertinBook or UpdateinBook.
    ''' </summary>
    Public Overridable ReadOnly Property BookName() As String
        Get
            Return "gBitacora"
        End Get
    End Property

    Public Overridable ReadOnly Property FieldName() As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_BitacoraInfo.FieldNames
        Get
            ' The cast holds because m_FieldName is assigned only in its initializer, with a
            ' FieldNames instance.
            Return CType(Me.m_FieldName, LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_BitacoraInfo.FieldNames)
        End Get
    End Property

    ''' <summary>
    ''' Returns the rows whose FechaDeEvento falls in the given year, mapped through
    ''' GetEntityObjects(row). That mapping resolves the table name again for every row. The result
    ''' is Nothing, not an empty list, when the table name is empty, the query yields no table, or
    ''' no row matches.
    ''' </summary>
    Public Function GetEntityObjectsByAño(ByVal año As Integer) As List(Of EntityObjects.CLS_BitacoraInfo)
        Try
            Dim eBook As New CLS_MAESTRA()
            eBook.ConnectionString = Me.m_ConnectionString
            ' The resolved name gates the query and is also the table text substituted into the
            ' SQL.
            Me.m_BookTableName = eBook.GetHeaderTableName(BookName)

            If String.IsNullOrEmpty(Me.m_BookTableName) = False Then
                ' año is an Integer, so String.Format writes it as plain digits into the WHERE
                ' clause compared against YEAR(FechaDeEvento).
                Dim oDatatable As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * From {0} Where YEAR(FechaDeEvento) = {1}", Me.m_BookTableName, año), ConnectionString)
                If Not oDatatable Is Nothing Then
                    If oDatatable.Rows.Count > 0 Then
                        Dim collObject As New List(Of EntityObjects.CLS_BitacoraInfo)
                        For Each row As DataRow In oDatatable.Rows
                            collObject.Add(Me.GetEntityObjects(row))
                        Next
                        Return collObject
                    End If
                End If

            End If
        Catch ex As Exception
            ' Callers receive a plain Exception carrying only the caught message, not the caught
            ' exception's type.
            Throw New Exception(ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Follows the same query and empty-result rules as the single-argument overload. Because VB
    ''' identifiers ignore case and this parameter hides the FieldName property, the caller's column
    ''' keys drive the mapping.
    ''' </summary>
    Public Function GetEntityObjectsByAño(ByVal año As Integer, ByVal FieldName As EntityObjects.CLS_BitacoraInfo.FieldNames) As List(Of EntityObjects.CLS_BitacoraInfo)
        Try
            Dim eBook As New CLS_MAESTRA()
            eBook.ConnectionString = Me.m_ConnectionString
            Me.m_BookTableName = eBook.GetHeaderTableName(BookName)

            If String.IsNullOrEmpty(Me.m_BookTableName) = False Then
                ' The FieldName argument plays no part in this query. Rows are mapped by
                ' GetEntityObjects(row, FieldName), which reads the supplied column names.
                Dim oDatatable As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * From {0} Where YEAR(FechaDeEvento) = {1}", Me.m_BookTableName, año), ConnectionString)
                If Not oDatatable Is Nothing Then
                    If oDatatable.Rows.Count > 0 Then
                        Dim collObject As New List(Of EntityObjects.CLS_BitacoraInfo)
                        For Each row As DataRow In oDatatable.Rows
                            collObject.Add(Me.GetEntityObjects(row, FieldName))
                        Next
                        Return collObject
                    End If
                End If

            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Maps one row using the instance's FieldName column keys. The table-name lookup only gates
    ''' the mapping, so an empty name returns Nothing even for a valid row. A DBNull column leaves
    ''' its property at the type's default. A missing column, or a value CType cannot convert,
    ''' raises an error that is rethrown as a plain Exception.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Row As DataRow) As EntityObjects.CLS_BitacoraInfo
        Try
            Dim eBook As New CLS_MAESTRA()
            eBook.ConnectionString = Me.m_ConnectionString
            Me.m_BookTableName = eBook.GetHeaderTableName(BookName)

            If String.IsNullOrEmpty(Me.m_BookTableName) = False Then
                Dim Entity As New EntityObjects.CLS_BitacoraInfo
                With Entity
                    ' FieldName.Id supplies the key for the Id property, while the lookup by Id
                    ' and Delete filter on the literal column IdgBitacora.
                    If Not IsDBNull(Row.Item(FieldName.Id)) Then .Id = CType(Row.Item(FieldName.Id), Integer)
                    If Not IsDBNull(Row.Item(FieldName.FechaImportacion)) Then .FechaImportacion = CType(Row.Item(FieldName.FechaImportacion), Date)
                    If Not IsDBNull(Row.Item(FieldName.FileName)) Then .FileName = CType(Row.Item(FieldName.FileName), String)
                    If Not IsDBNull(Row.Item(FieldName.FullFileName)) Then .FullFileName = CType(Row.Item(FieldName.FullFileName), String)
                    If Not IsDBNull(Row.Item(FieldName.IdgMaestra)) Then .IdgMaestra = CType(Row.Item(FieldName.IdgMaestra), Integer)
                    If Not IsDBNull(Row.Item(FieldName.Message)) Then .Message = CType(Row.Item(FieldName.Message), String)
                    If Not IsDBNull(Row.Item(FieldName.XML)) Then .XML = CType(Row.Item(FieldName.XML), String)
                    If Not IsDBNull(Row.Item(FieldName.Origen)) Then .Origen = CType(Row.Item(FieldName.Origen), String)
                    If Not IsDBNull(Row.Item(FieldName.Usuario)) Then .Usuario = CType(Row.Item(FieldName.Usuario), String)
                    If Not IsDBNull(Row.Item(FieldName.Evento)) Then .Evento = CType(Row.Item(FieldName.Evento), String)
                    ' FechaDeEvento is the column that both GetEntityObjectsByAño overloads filter
                    ' on by year.
                    If Not IsDBNull(Row.Item(FieldName.FechaDeEvento)) Then .FechaDeEvento = CType(Row.Item(FieldName.FechaDeEvento), Date)
                    If Not IsDBNull(Row.Item(FieldName.SolicitudId)) Then .SolicitudId = CType(Row.Item(FieldName.SolicitudId), Integer)
                End With
                Return Entity
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Identical to the overload above, except that the FIeldName parameter supplies the column
    ''' keys. VB treats it as the same identifier as the FieldName property, so the property is
    ''' never consulted here.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Row As DataRow, ByVal FIeldName As EntityObjects.CLS_BitacoraInfo.FieldNames) As EntityObjects.CLS_BitacoraInfo
        Try
            Dim eBook As New CLS_MAESTRA()
            eBook.ConnectionString = Me.m_ConnectionString
            Me.m_BookTableName = eBook.GetHeaderTableName(BookName)

            If String.IsNullOrEmpty(Me.m_BookTableName) = False Then
                Dim Entity As New EntityObjects.CLS_BitacoraInfo
                With Entity
                    If Not IsDBNull(Row.Item(FIeldName.Id)) Then .Id = CType(Row.Item(FIeldName.Id), Integer)
                    If Not IsDBNull(Row.Item(FIeldName.FechaImportacion)) Then .FechaImportacion = CType(Row.Item(FIeldName.FechaImportacion), Date)
                    If Not IsDBNull(Row.Item(FIeldName.FileName)) Then .FileName = CType(Row.Item(FIeldName.FileName), String)
                    If Not IsDBNull(Row.Item(FIeldName.FullFileName)) Then .FullFileName = CType(Row.Item(FIeldName.FullFileName), String)
                    If Not IsDBNull(Row.Item(FIeldName.IdgMaestra)) Then .IdgMaestra = CType(Row.Item(FIeldName.IdgMaestra), Integer)
                    If Not IsDBNull(Row.Item(FIeldName.Message)) Then .Message = CType(Row.Item(FIeldName.Message), String)
                    If Not IsDBNull(Row.Item(FIeldName.XML)) Then .XML = CType(Row.Item(FIeldName.XML), String)
                    If Not IsDBNull(Row.Item(FIeldName.Origen)) Then .Origen = CType(Row.Item(FIeldName.Origen), String)
                    If Not IsDBNull(Row.Item(FIeldName.Usuario)) Then .Usuario = CType(Row.Item(FIeldName.Usuario), String)
                    If Not IsDBNull(Row.Item(FIeldName.Evento)) Then .Evento = CType(Row.Item(FIeldName.Evento), String)
                    If Not IsDBNull(Row.Item(FIeldName.FechaDeEvento)) Then .FechaDeEvento = CType(Row.Item(FIeldName.FechaDeEvento), Date)
                    If Not IsDBNull(Row.Item(FIeldName.SolicitudId)) Then .SolicitudId = CType(Row.Item(FIeldName.SolicitudId), Integer)
                End With
                Return Entity
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Loads the whole table with no filter and maps each row through GetEntityObjects(row);
    ''' returns Nothing when the table name is empty or there are no rows.
    ''' </summary>
    Public Function GetEntityObjects() As List(Of EntityObjects.CLS_BitacoraInfo)
        Try
            Dim eBook As New CLS_MAESTRA()
            eBook.ConnectionString = Me.m_ConnectionString
            Me.m_BookTableName = eBook.GetHeaderTableName(BookName)

            If String.IsNullOrEmpty(Me.m_BookTableName) = False Then
                Dim oDatatable As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * From {0}", Me.m_BookTableName), ConnectionString)
                If Not oDatatable Is Nothing Then
                    If oDatatable.Rows.Count > 0 Then
                        Dim collObject As New List(Of EntityObjects.CLS_BitacoraInfo)
                        For Each row As DataRow In oDatatable.Rows
                            collObject.Add(Me.GetEntityObjects(row))
                        Next
                        Return collObject
                    End If
                End If

            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Filters on IdgBitacora and maps only the first row returned. Returns Nothing when the table
    ''' name is empty or no row matches.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Id As Integer) As EntityObjects.CLS_BitacoraInfo
        Try
            Dim eBook As New CLS_MAESTRA()
            eBook.ConnectionString = Me.m_ConnectionString
            Me.m_BookTableName = eBook.GetHeaderTableName(BookName)

            If String.IsNullOrEmpty(m_BookTableName) = False Then
                Dim oDatatable As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * From {0} Where IdgBitacora = {1}", Me.m_BookTableName, Id), ConnectionString)
                If Not oDatatable Is Nothing Then
                    If oDatatable.Rows.Count > 0 Then
                        Return Me.GetEntityObjects(oDatatable.Rows(0))
                    End If
                End If
            End If
        Catch ex As Exception
            ' Unlike the other methods, this rethrows the caught exception object itself, so
            ' callers see its original type rather than a new plain Exception.
            Throw ex
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds one CLS_FieldValues entry per column except Id, then hands the list and BookName to
    ''' InsertinBook, returning that call's result.
    ''' </summary>
    Public Function Insert(ByVal BitacoraInfo As EntityObjects.CLS_BitacoraInfo) As Int32
        Try
            Dim eBook As New CLS_MAESTRA()
            eBook.ConnectionString = Me.m_ConnectionString
            Me.m_BookTableName = eBook.GetHeaderTableName(BookName)

            If BitacoraInfo IsNot Nothing Then
                With BitacoraInfo
                    Dim FieldsValues As New List(Of CLS_FieldValues)
                    ' Both timestamps come from the clock, so whatever the entity carries in
                    ' FechaImportacion and FechaDeEvento is not written. FechaImportacion is
                    ' passed as a Date, while FechaDeEvento below is passed as the string form of
                    ' Now().
                    FieldsValues.Add(New CLS_FieldValues(Me.FieldName.FechaImportacion, Date.Now, ModEnums.FieldType.eDate))
                    FieldsValues.Add(New CLS_FieldValues(Me.FieldName.FileName, .FileName, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(Me.FieldName.FullFileName, .FullFileName, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(Me.FieldName.IdgMaestra, .IdgMaestra, ModEnums.FieldType.eNumeric))
                    FieldsValues.Add(New CLS_FieldValues(Me.FieldName.Message, .Message, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(Me.FieldName.XML, .XML, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(Me.FieldName.Origen, .Origen, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(Me.FieldName.Usuario, .Usuario, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(Me.FieldName.Evento, .Evento, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(Me.FieldName.FechaDeEvento, CType(Now(), String), ModEnums.FieldType.eDate))
                    FieldsValues.Add(New CLS_FieldValues(Me.FieldName.SolicitudId, .SolicitudId, ModEnums.FieldType.eNumeric))

                    ' The list is built before this check, so a blank table name discards it and
                    ' the method falls through to the final return.
                    If String.IsNullOrWhiteSpace(Me.m_BookTableName) = False Then
                        Return InsertinBook(BookName, FieldsValues, Nothing, ConnectionString)
                    End If
                End With
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        ' Reached when BitacoraInfo is Nothing or the table name is blank; False converts to 0
        ' under the Int32 return type.
        Return False
    End Function

    ''' <summary>
    ''' Same as the overload above, except that the caller's FieldNames supplies the column keys and
    ''' both timestamps are passed as strings of Now(). The table-name gate uses BookName, while
    ''' InsertinBook receives the m_BookName constant.
    ''' </summary>
    Public Function Insert(ByVal BitacoraInfo As EntityObjects.CLS_BitacoraInfo, ByVal FieldName As EntityObjects.CLS_BitacoraInfo.FieldNames) As Int32
        Try
            Dim eBook As New CLS_MAESTRA()
            eBook.ConnectionString = Me.m_ConnectionString
            Me.m_BookTableName = eBook.GetHeaderTableName(BookName)

            If BitacoraInfo IsNot Nothing Then
                With BitacoraInfo
                    Dim FieldsValues As New List(Of CLS_FieldValues)
                    FieldsValues.Add(New CLS_FieldValues(FieldName.FechaImportacion, CType(Now(), String), ModEnums.FieldType.eDate))
                    FieldsValues.Add(New CLS_FieldValues(FieldName.FileName, .FileName, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(FieldName.FullFileName, .FullFileName, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(FieldName.IdgMaestra, .IdgMaestra, ModEnums.FieldType.eNumeric))
                    FieldsValues.Add(New CLS_FieldValues(FieldName.Message, .Message, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(FieldName.XML, .XML, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(FieldName.Origen, .Origen, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(FieldName.Usuario, .Usuario, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(FieldName.Evento, .Evento, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(FieldName.FechaDeEvento, CType(Now(), String), ModEnums.FieldType.eDate))
                    FieldsValues.Add(New CLS_FieldValues(FieldName.SolicitudId, .SolicitudId, ModEnums.FieldType.eNumeric))

                    If String.IsNullOrWhiteSpace(Me.m_BookTableName) = False Then
                        Return InsertinBook(m_BookName, FieldsValues, Nothing, ConnectionString)
                    End If
                End With
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Writes every column except Id, FechaImportacion and FechaDeEvento, so neither timestamp is
    ''' passed on update. The entity's Id is handed to UpdateinBook to identify the row. Returns
    ''' UpdateinBook's result, or 0 when BitacoraInfo is Nothing or the table name is blank.
    ''' </summary>
    Public Function Update(ByVal BitacoraInfo As EntityObjects.CLS_BitacoraInfo) As Int32
        Try
            Dim eBook As New CLS_MAESTRA()
            eBook.ConnectionString = Me.m_ConnectionString
            Me.m_BookTableName = eBook.GetHeaderTableName(BookName)

            If BitacoraInfo IsNot Nothing Then
                With BitacoraInfo
                    Dim FieldsValues As New List(Of CLS_FieldValues)
                    FieldsValues.Add(New CLS_FieldValues(Me.FieldName.FileName, .FileName, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(Me.FieldName.FullFileName, .FullFileName, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(Me.FieldName.IdgMaestra, .IdgMaestra, ModEnums.FieldType.eNumeric))
                    FieldsValues.Add(New CLS_FieldValues(Me.FieldName.Message, .Message, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(Me.FieldName.XML, .XML, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(Me.FieldName.Origen, .Origen, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(Me.FieldName.Usuario, .Usuario, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(Me.FieldName.Evento, .Evento, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(Me.FieldName.SolicitudId, .SolicitudId, ModEnums.FieldType.eNumeric))

                    ' As in Insert, the field list is built before this gate and is dropped when
                    ' the table name is blank.
                    If String.IsNullOrWhiteSpace(Me.m_BookTableName) = False Then
                        Return UpdateinBook(BookName, FieldsValues, Nothing, .Id, Me.m_ConnectionString)
                    End If
                End With
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Uses the same fields and return rules as the overload above, but takes its column keys from
    ''' the caller's FieldNames and passes m_BookName as the book to UpdateinBook.
    ''' </summary>
    Public Function Update(ByVal BitacoraInfo As EntityObjects.CLS_BitacoraInfo, ByVal FieldName As EntityObjects.CLS_BitacoraInfo.FieldNames) As Int32
        Try
            Dim eBook As New CLS_MAESTRA()
            eBook.ConnectionString = Me.m_ConnectionString
            Me.m_BookTableName = eBook.GetHeaderTableName(BookName)

            If BitacoraInfo IsNot Nothing Then
                With BitacoraInfo
                    Dim FieldsValues As New List(Of CLS_FieldValues)
                    FieldsValues.Add(New CLS_FieldValues(FieldName.FileName, .FileName, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(FieldName.FullFileName, .FullFileName, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(FieldName.IdgMaestra, .IdgMaestra, ModEnums.FieldType.eNumeric))
                    FieldsValues.Add(New CLS_FieldValues(FieldName.Message, .Message, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(FieldName.XML, .XML, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(FieldName.Origen, .Origen, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(FieldName.Usuario, .Usuario, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(FieldName.Evento, .Evento, ModEnums.FieldType.eString))
                    FieldsValues.Add(New CLS_FieldValues(FieldName.SolicitudId, .SolicitudId, ModEnums.FieldType.eNumeric))

                    If String.IsNullOrWhiteSpace(Me.m_BookTableName) = False Then
                        Return UpdateinBook(m_BookName, FieldsValues, Nothing, .Id, Me.m_ConnectionString)
                    End If
                End With
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns the number of rows deleted, or 0 when the book has no table name.
    ''' </summary>
    Public Function Delete(ByVal Id As Integer) As Integer
        ' The table name is resolved first, so an empty name skips the DELETE and the method
        ' returns 0 without touching the database.
        Try
            Dim eBook As New CLS_MAESTRA()
            eBook.ConnectionString = Me.m_ConnectionString
            Me.m_BookTableName = eBook.GetHeaderTableName(BookName)

            If String.IsNullOrEmpty(Me.m_BookTableName) = False Then
                ' Deletes only rows with Bloqueado = 0; SELECT @@ROWCOUNT then reports how many
                ' the DELETE removed, and ExecuteScalar's result is converted to Integer. For
                ' example, an Id matching one row with Bloqueado = 1 deletes nothing and returns
                ' 0, the same result as an Id with no row.
                Return SqlHelper.ExecuteScalar(String.Format("Delete From {0} Where IdgBitacora = {1} And Bloqueado = 0; SELECT @@ROWCOUNT", Me.m_BookTableName, Id), ConnectionString, 0)
            End If
        Catch ex As Exception
            ' Any failure in the lookup, the statement or the conversion reaches the caller as a
            ' plain Exception with the original message.
            Throw New Exception(ex.Message)
        End Try
        Return 0
    End Function

End Class
End Namespace

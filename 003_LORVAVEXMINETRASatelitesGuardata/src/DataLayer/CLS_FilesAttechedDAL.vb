' Reads and writes attached-file records for the book named gFilesAttached and maps rows to
' CLS_FilesAttechedInfo objects. Each public method first asks CLS_MAESTRA for that book's header
' table name, using this instance's connection string, and stores it in m_tableName. When no name
' comes back, the method skips its work and returns Nothing or 0. Reads format CConsultas
' templates with the table name and an id, then hand each row to the row-mapping overload. Insert
' and Update build a field list and pass it to InsertinBook or UpdateinBook.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.ModBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.ModEnums
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
Public Class CLS_FilesAttechedDAL
    ''' <summary>
    ''' Book key that CLS_MAESTRA resolves to the physical table name.
    ''' </summary>
    Public Const m_BookName As String = "gFilesAttached"
    ''' <summary>
    ''' Overwritten at the start of every public method, so it holds the result of the latest
    ''' lookup.
    ''' </summary>
    Private m_tableName As String = String.Empty
    Private m_ConnectionString As String

    ''' <summary>
    ''' When the global system connection string is blank or whitespace, ConnectionString stays
    ''' Nothing. The caller must then set it, or later lookups and queries receive Nothing.
    ''' </summary>
    Public Sub New()
        If Not String.IsNullOrWhiteSpace(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
            ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End If
    End Sub

    Public Property ConnectionString As String
        Get
            Return Me.m_ConnectionString
        End Get
        Set(value As String)
            Me.m_ConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' Every named column must exist in the row, or the indexer throws. A DBNull column leaves that
    ''' property at its default. The table-name lookup still runs here, so in the list methods each
    ''' row costs one more lookup, and an empty name turns that row into Nothing.
    ''' </summary>
    Public Function GetEntityObjects(Row As DataRow) As CLS_FilesAttechedInfo
        Try
            Dim m_DAL = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            m_DAL.ConnectionString = Me.m_ConnectionString
            Me.m_tableName = m_DAL.GetHeaderTableName(m_BookName)
            If Not String.IsNullOrEmpty(Me.m_tableName) Then
                Dim m_Info As New CLS_FilesAttechedInfo
                With m_Info
                    If Not IsDBNull(Row.Item("Id")) Then
                        .Id = CInt(Row.Item("Id"))
                    End If
                    If Not IsDBNull(Row.Item("Descripcion")) Then
                        .Descripcion = CStr(Row.Item("Descripcion"))
                    End If
                    If Not IsDBNull(Row.Item("Nombre")) Then
                        .Nombre = CStr(Row.Item("Nombre"))
                    End If
                    If Not IsDBNull(Row.Item("Ruta_Archivo")) Then
                        .Ruta_Archivo = CStr(Row.Item("Ruta_Archivo"))
                    End If
                    If Not IsDBNull(Row.Item("gMaestraId")) Then
                        .gMaestraId = CInt(Row.Item("gMaestraId"))
                    End If

                    If Not IsDBNull(Row.Item("FileUploadedId")) Then
                        .FileUploadedId = CInt(Row.Item("FileUploadedId"))
                    End If
                End With
                Return m_Info
            End If
            Return Nothing
        Catch ex As Exception
            ' Only the message is carried over; the original exception type and stack trace are
            ' lost.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing, not an empty list, when no table name is found or the query returns no
    ''' rows, so callers must check for Nothing.
    ''' </summary>
    Public Function GetEntityObjects() As List(Of CLS_FilesAttechedInfo)
        Try
            Dim m_DAL = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            m_DAL.ConnectionString = Me.m_ConnectionString
            Me.m_tableName = m_DAL.GetHeaderTableName(m_BookName)
            If Not String.IsNullOrEmpty(Me.m_tableName) Then
                Dim m_Table As DataTable
                m_Table = SqlHelper.ExecuteDatatable(String.Format(CConsultas.FilesAttached_SelectAll, Me.m_tableName), ConnectionString)
                If Not m_Table Is Nothing Then
                    If m_Table.Rows.Count > 0 Then
                        Dim m_List As New List(Of CLS_FilesAttechedInfo)
                        For Each row As DataRow In m_Table.Rows
                            ' Elements come from the row overload, so an element can be Nothing if
                            ' that overload's lookup finds no table name.
                            m_List.Add(GetEntityObjects(row))
                        Next
                        Return m_List
                    End If
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Id is formatted into the select template after the table name. Only the first row is mapped,
    ''' even if the query returns several.
    ''' </summary>
    Public Function GetEntityObjects(Id As Integer) As CLS_FilesAttechedInfo
        Try
            Dim m_DAL = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            m_DAL.ConnectionString = Me.m_ConnectionString
            Me.m_tableName = m_DAL.GetHeaderTableName(m_BookName)
            If Not String.IsNullOrEmpty(Me.m_tableName) Then
                Dim m_Table As DataTable
                m_Table = SqlHelper.ExecuteDatatable(String.Format(CConsultas.FilesAttached_SelectBy, Me.m_tableName, Id), ConnectionString)
                If Not m_Table Is Nothing Then
                    If m_Table.Rows.Count > 0 Then
                        Return GetEntityObjects(m_Table.Rows(0))
                    End If
                End If
            End If
            Return Nothing
        Catch ex As Exception
            ' Throw ex rethrows the same exception object but restarts its stack trace at this
            ' line.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' ComprobanteId fills the gMaestraId filter template. The list follows the same
    ''' Nothing-on-empty rule as the parameterless overload.
    ''' </summary>
    Public Function GetEntityObjectsBygMaestraId(ComprobanteId As Integer) As List(Of CLS_FilesAttechedInfo)
        Try
            Dim m_DAL = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            m_DAL.ConnectionString = Me.m_ConnectionString
            Me.m_tableName = m_DAL.GetHeaderTableName(m_BookName)
            If Not String.IsNullOrEmpty(Me.m_tableName) Then
                Dim m_Table As DataTable
                m_Table = SqlHelper.ExecuteDatatable(String.Format(CConsultas.FilesAttached_SelectByComprobanteIdMaestra, Me.m_tableName, ComprobanteId), ConnectionString)
                If Not m_Table Is Nothing Then
                    If m_Table.Rows.Count > 0 Then
                        Dim m_List As New List(Of CLS_FilesAttechedInfo)
                        For Each row As DataRow In m_Table.Rows
                            m_List.Add(GetEntityObjects(row))
                        Next
                        Return m_List
                    End If
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Id is not sent; the two integer properties are passed as strings tagged FieldType.Integer,
    ''' so FileUploadedId 42 becomes "42". Return Nothing in an Integer function yields 0, so 0 also
    ''' means the info was Nothing or no table was found.
    ''' </summary>
    Public Function Insert(FilesAttachedInfo As CLS_FilesAttechedInfo) As Integer
        Try
            Dim m_DAL = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            m_DAL.ConnectionString = Me.m_ConnectionString
            Me.m_tableName = m_DAL.GetHeaderTableName(m_BookName)
            If Not FilesAttachedInfo Is Nothing Then
                With FilesAttachedInfo
                    Dim m_Fields As New List(Of CLS_FieldValues)
                    m_Fields.Add(New CLS_FieldValues("Descripcion", .Descripcion))
                    m_Fields.Add(New CLS_FieldValues("Nombre", .Nombre))
                    m_Fields.Add(New CLS_FieldValues("Ruta_Archivo", .Ruta_Archivo))
                    m_Fields.Add(New CLS_FieldValues("FileUploadedId", CStr(.FileUploadedId), FieldType.Integer))
                    m_Fields.Add(New CLS_FieldValues("gMaestraId", CStr(.gMaestraId), FieldType.Integer))

                    ' Only the table name is checked here; InsertinBook receives the book name and
                    ' resolves its own target.
                    If Not (String.IsNullOrWhiteSpace(Me.m_tableName)) Then
                        Return InsertinBook(m_BookName, m_Fields, Nothing, ConnectionString)
                    End If
                End With
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sends the same five fields as Insert and uses .Id to pick the record. A missing table name
    ''' or a Nothing argument gives 0.
    ''' </summary>
    Public Function Update(FilesAttachedInfo As CLS_FilesAttechedInfo) As Integer
        Try
            Dim m_DAL = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            m_DAL.ConnectionString = Me.m_ConnectionString
            Me.m_tableName = m_DAL.GetHeaderTableName(m_BookName)
            If Not FilesAttachedInfo Is Nothing Then
                With FilesAttachedInfo
                    Dim m_Fields As New List(Of CLS_FieldValues)
                    m_Fields.Add(New CLS_FieldValues("Descripcion", .Descripcion))
                    m_Fields.Add(New CLS_FieldValues("Nombre", .Nombre))
                    m_Fields.Add(New CLS_FieldValues("Ruta_Archivo", .Ruta_Archivo))
                    m_Fields.Add(New CLS_FieldValues("FileUploadedId", CStr(.FileUploadedId), FieldType.Integer))
                    m_Fields.Add(New CLS_FieldValues("gMaestraId", CStr(.gMaestraId), FieldType.Integer))
                    If Not (String.IsNullOrWhiteSpace(Me.m_tableName)) Then
                        Return UpdateinBook(m_BookName, m_Fields, Nothing, .Id, Me.m_ConnectionString)
                    End If
                End With
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The delete template is filled with the table name and Id. ExecuteScalar is called with a
    ''' third argument of 0, and its scalar result is converted with CInt and returned.
    ''' </summary>
    Public Function Delete(Id As Integer) As Integer
        Try
            Dim m_DAL = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            m_DAL.ConnectionString = Me.m_ConnectionString
            Me.m_tableName = m_DAL.GetHeaderTableName(m_BookName)
            If Not String.IsNullOrEmpty(Me.m_tableName) Then
                Dim m_Delete As Integer
                m_Delete = CInt(SqlHelper.ExecuteScalar(String.Format(CConsultas.FilesAttached_Delete, Me.m_tableName, Id), Me.ConnectionString, 0))
                Return m_Delete
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        ' Reached only when no table name was found, since the success path returns inside the If.
        Return 0
    End Function
End Class
End Namespace

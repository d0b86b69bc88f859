Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.QueryLayer

Namespace DataLayer

    ''' <summary>
    ''' Reads, inserts, updates and deletes gCFDIRelacionado records, where each record ties a UUID
    ''' to an OperacionId. Every method resolves the physical table from the BookName property, and
    ''' every column name comes from the FieldNames object set up in the constructor.
    ''' </summary>
    Public Class CLS_gCFDIRelacionadoDAL
        Inherits CLS_BaseDataObject
#Region "Constructores"

        ''' <summary>
        ''' Variable compartida para el nombre del Libro
        ''' </summary>
        ''' <remarks></remarks>
        Public Shadows Const m_BookName As String = "gCFDIRelacionado"
        ''' <summary>
        ''' PI must be set before FieldName is used, because every column name in the read and write
        ''' methods is taken from it.
        ''' </summary>
        Sub New()
            PI = New CLS_gCFDIRelacionadoInfo.FieldNames
        End Sub
#End Region

#Region "Propiedades"

        ''' <summary>
        ''' Overridable, so a derived class can return a different book name; every method here
        ''' reads the book through this property, not through the constant.
        ''' </summary>
        Public Overridable ReadOnly Property BookName() As String
            Get
                Return m_BookName
            End Get
        End Property

        ''' <summary>
        ''' Declared as Object but only ever assigned a CLS_gCFDIRelacionadoInfo.FieldNames, so the
        ''' CType in FieldName succeeds.
        ''' </summary>
        Private PI As Object
        Public Overridable ReadOnly Property FieldName() As CLS_gCFDIRelacionadoInfo.FieldNames
            Get
                Return CType(PI, CLS_gCFDIRelacionadoInfo.FieldNames)
            End Get
        End Property

#End Region

#Region "Funciones Compartidas"

        ''' <summary>
        ''' Devuelve el nombre de la tabla del libro indicado
        ''' </summary>
        ''' <returns>Nombre de la tabla</returns>
        ''' <remarks></remarks>
        Private Function GetTableName(ByVal Name As String) As String
            Dim ctl As New CLS_MAESTRA()
            Dim TableName As String = [String].Empty
            ' Returns an empty string and skips the lookup when PROCNASA.GLOBAL.CONFIG is Nothing
            ' or this object has no connection string. Callers treat an empty name as nothing to
            ' read or delete.
            If PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(ConnectionString) Then
                TableName = ctl.GetHeaderTableName(Name)
            End If
            Return TableName
        End Function

        ''' <summary>
        ''' Returns every record for OperacionId, which fills the second slot of SQL_SELECT after
        ''' the table name. An unresolved table and an empty result both give an empty list, not an
        ''' error.
        ''' </summary>
        Public Function GetEntityObjects(ByVal OperacionId As Integer) As List(Of CLS_gCFDIRelacionadoInfo)
            Dim dt As New DataTable
            Dim result As New List(Of CLS_gCFDIRelacionadoInfo)
            Try
                Dim Name As String = GetTableName(BookName)
                If Not String.IsNullOrEmpty(Name) Then
                    Dim SQL As String = String.Format(QueryLayer.CLS_gCFDIRelacionadoQL.SQL_SELECT, Name, OperacionId)
                    dt = ExecuteDatatable(SQL, Nothing, Nothing)
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        For Each r As DataRow In dt.Rows
                            result.Add(GetEntityObject(r))
                        Next
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
            Return result
        End Function

        ''' <summary>
        ''' CInt and CStr throw on DBNull, so Id, UUID and OperacionId must be non-null in every
        ''' selected row. A Nothing row yields Nothing.
        ''' </summary>
        Private Function GetEntityObject(ByVal Rw As DataRow) As CLS_gCFDIRelacionadoInfo
            Dim result As CLS_gCFDIRelacionadoInfo = Nothing

            If Rw IsNot Nothing Then
                result = New CLS_gCFDIRelacionadoInfo
                result.Id = CInt(Rw(FieldName.Id))
                result.UUID = CStr(Rw(FieldName.UUID))
                result.OperacionId = CInt(Rw(FieldName.OperacionId))
            End If
            Return result
        End Function

#End Region

#Region "Metodos Generador"

        ''' <summary>
        ''' Sends OperacionId as a number and UUID as text, leaving the Id to the store, and returns
        ''' the new Id that InsertinBook reports.
        ''' </summary>
        Public Function Insert(ByVal gCFDIRelacionado As CLS_gCFDIRelacionadoInfo) As Integer
            Dim values As List(Of CLS_FieldValues)
            Dim eBookCatInfo As CLS_gCFDIRelacionadoInfo
            Dim newId As Integer
            Try
                values = New List(Of CLS_FieldValues)
                eBookCatInfo = gCFDIRelacionado
                values.Add(New CLS_FieldValues(FieldName.OperacionId, eBookCatInfo.OperacionId, FieldType.NumberFT))
                values.Add(New CLS_FieldValues(FieldName.UUID, eBookCatInfo.UUID, FieldType.TextFT))
                eBookCatInfo = Nothing
                newId = InsertinBook(BookName, values, Nothing, ConnectionString)
            Catch ex As Exception
                Throw ex
            End Try
            Return newId
        End Function

        Public Function Update(ByVal gCFDIRelacionado As CLS_gCFDIRelacionadoInfo) As Integer
            Dim values As List(Of CLS_FieldValues)
            Dim eBookCatInfo As CLS_gCFDIRelacionadoInfo
            Dim newId As Integer
            Try
                values = New List(Of CLS_FieldValues)
                eBookCatInfo = gCFDIRelacionado
                values.Add(New CLS_FieldValues(FieldName.Id, eBookCatInfo.Id, FieldType.NumberFT))
                values.Add(New CLS_FieldValues(FieldName.OperacionId, eBookCatInfo.OperacionId, FieldType.NumberFT))
                values.Add(New CLS_FieldValues(FieldName.UUID, eBookCatInfo.UUID, FieldType.TextFT))
                eBookCatInfo = Nothing
                ' Returns the entity's own Id when UpdateinBook reports more than zero affected
                ' rows, and 0 otherwise. For example, updating Id 42 returns 42 if the record
                ' exists and 0 if it does not.
                newId = Iif(UpdateinBook(BookName, values, Nothing, CLng(gCFDIRelacionado.Id), ConnectionString) > 0, gCFDIRelacionado.Id, 0)
            Catch ex As Exception
                Throw ex
            End Try
            Return newId
        End Function

#End Region

#Region "Metodos Personalizados"
        ''' <summary>
        ''' Elimina una entidad (Libro-CLS_gCFDIRelacionado) por OperacionId
        ''' </summary>
        ''' <param name="Id">OperacionId del Libro CLS_gCFDIRelacionado a eliminar</param>
        ''' <returns>Número de registros afectados</returns>
        Public Function DeleteByOperacionId(ByVal Id As Integer) As Integer
            Dim result As Integer
            Dim Name As String = String.Empty
            Try
                Name = GetTableName(BookName)
                If Not String.IsNullOrEmpty(Name) Then
                    ' The formatted SQL_DELETE runs through ExecuteScalar, and its scalar result,
                    ' converted with CInt, is returned as the count. If no table resolves,
                    ' execution falls through to Return 0.
                    result = CInt(SqlHelper.ExecuteScalar(String.Format(QueryLayer.CLS_gCFDIRelacionadoQL.SQL_DELETE, Name, Id), ConnectionString, 0))
                    Return result
                End If
            Catch ex As Exception
                ' Thrown again with only the message text, so the original exception type and
                ' stack are not kept.
                Throw New Exception(ex.Message)
            End Try
            Return 0
        End Function

#End Region

    End Class

End Namespace

Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
''' <summary>
''' Data access for the gRetenciones book: each public method first resolves the book's physical
''' table through CLS_MAESTRA, and returns Nothing or 0 without touching data when that name comes
''' back empty.
''' </summary>
Public Class CLS_gRetencionesDAL
#Region " Constructors "
    ''' <summary>
    ''' Takes the system connection string from CONFIG only when it is set; otherwise
    ''' ConnectionString stays Nothing and must be assigned before calling any method that relies on
    ''' it.
    ''' </summary>
    Sub New()
        If Not String.IsNullOrWhiteSpace(CONFIG.SystemConnectionString) Then
            ConnectionString = CONFIG.SystemConnectionString
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Holds the same text that BookName returns, but as a constant it does not follow an override
    ''' of BookName in a derived class.
    ''' </summary>
    Public Const m_BookName As String = "gRetenciones"

    ''' <summary>
    ''' Every method overwrites this with its own lookup before reading it, so it carries no
    ''' meaningful state from one call to the next.
    ''' </summary>
    Private _TableName As String = String.Empty

    ''' <summary>
    ''' Default column-name set used by the overloads that do not take their own FieldNames
    ''' argument.
    ''' </summary>
    Private _FieldName As New EntityObjects.CLS_gRetencionesInfo.FieldNames

    Private _ConnectionStringDB As String
    Public Property ConnectionString() As String
        Get
            Return _ConnectionStringDB
        End Get
        Set(ByVal value As String)
            _ConnectionStringDB = value
        End Set
    End Property

#Region " bookName "
    ''' <summary>
    ''' Passed to the table lookups and to InsertinBook and UpdateinBook; the overloads taking a
    ''' FieldNames argument pass the literal "gRetenciones" to those calls instead, so they do not
    ''' follow an override here.
    ''' </summary>
    Public Overridable ReadOnly Property BookName() As String
        Get
            Return "gRetenciones"
        End Get
    End Property
#End Region

    Public Overridable ReadOnly Property FieldName() As EntityObjects.CLS_gRetencionesInfo.FieldNames
        Get
            Return _FieldName
        End Get
    End Property


#Region " GetEntityObjects "
    ''' <summary>
    ''' Runs a SELECT over the resolved table, appending Filtro verbatim as the WHERE clause, on the
    ''' given connection, and maps only the first returned row; any further rows are discarded.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Filtro As String, ByVal conn As String) As EntityObjects.CLS_gRetencionesInfo
        Try
            Dim gRetencionesInfo As New EntityObjects.CLS_gRetencionesInfo
            Dim MaestraDAL As New CLS_MAESTRA
            MaestraDAL.ConnectionString = _ConnectionStringDB
            ' The table name here is looked up against conn, not against the instance connection
            ' string that the other overloads use.
            _TableName = GetHeaderTableName(BookName, conn)
            If Not String.IsNullOrEmpty(_TableName) Then

                Dim dt As DataTable = ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1}", _TableName, Filtro), conn, 0)
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        ' The single-row overload resolves its table through _ConnectionStringDB,
                        ' so the field is pointed at conn for that call and restored afterwards.
                        Dim prevConn As String = _ConnectionStringDB
                        _ConnectionStringDB = conn
                        Try
                            ' Returning from inside Try still runs Finally, so the previous
                            ' connection string is put back whether the mapping succeeds or
                            ' throws.
                            Return GetEntityObjects(dt.Rows(0))
                        Finally
                            _ConnectionStringDB = prevConn
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception : Throw New Exception(ex.Message) : End Try
        ' Reached when the table name is empty, the query returns no table, or the table has zero
        ' rows.
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds an entity from one row using the default column names; a column holding DBNull leaves
    ''' that property at its default (0 or Nothing) instead of failing the cast.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Row As DataRow) As EntityObjects.CLS_gRetencionesInfo
        Try
            Dim MaestraDAL As New CLS_MAESTRA
            MaestraDAL.ConnectionString = _ConnectionStringDB
            ' Even though the row is already loaded, this still performs a table lookup on the
            ' instance connection string, and returns Nothing if the book cannot be resolved
            ' there.
            _TableName = MaestraDAL.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(_TableName) Then
                Dim gRetencionesInfo As New EntityObjects.CLS_gRetencionesInfo
                With gRetencionesInfo
                    ' Each CType needs the column value to convert to Integer, String or Decimal;
                    ' a value that cannot convert throws, and the Catch rethrows it as a new
                    ' Exception carrying only the message.
                    If Not IsDBNull(Row(FieldName.Id)) Then .Id = CType(Row(FieldName.Id), Integer)
                    If Not IsDBNull(Row(FieldName.IdComprobante)) Then .IdComprobante = CType(Row(FieldName.IdComprobante), Integer)
                    If Not IsDBNull(Row(FieldName.Clave_Impuesto)) Then .Clave_Impuesto = CType(Row(FieldName.Clave_Impuesto), String)
                    If Not IsDBNull(Row(FieldName.impuesto)) Then .impuesto = CType(Row(FieldName.impuesto), String)
                    If Not IsDBNull(Row(FieldName.importe)) Then .importe = CType(Row(FieldName.importe), Decimal)
                End With
                Return gRetencionesInfo
            End If
        Catch ex As Exception : Throw New Exception(ex.Message) : End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Performs the same mapping as the previous overload, but column names come from the caller's
    ''' FieldNames; since VB names are case-insensitive, the FIeldName parameter hides the FieldName
    ''' property inside this method.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Row As DataRow, ByVal FIeldName As EntityObjects.CLS_gRetencionesInfo.FieldNames) As EntityObjects.CLS_gRetencionesInfo
        Try
            Dim MaestraDAL As New CLS_MAESTRA
            MaestraDAL.ConnectionString = _ConnectionStringDB
            _TableName = MaestraDAL.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(_TableName) Then
                Dim gRetencionesInfo As New EntityObjects.CLS_gRetencionesInfo
                With gRetencionesInfo
                    If Not IsDBNull(Row(FIeldName.Id)) Then .Id = CType(Row(FIeldName.Id), Integer)
                    If Not IsDBNull(Row(FIeldName.IdComprobante)) Then .IdComprobante = CType(Row(FIeldName.IdComprobante), Integer)
                    If Not IsDBNull(Row(FIeldName.Clave_Impuesto)) Then .Clave_Impuesto = CType(Row(FIeldName.Clave_Impuesto), String)
                    If Not IsDBNull(Row(FIeldName.impuesto)) Then .impuesto = CType(Row(FIeldName.impuesto), String)
                    If Not IsDBNull(Row(FIeldName.importe)) Then .importe = CType(Row(FIeldName.importe), Decimal)
                End With
                Return gRetencionesInfo
            End If
        Catch ex As Exception : Throw New Exception(ex.Message) : End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Retorna una lista de EntityObjects.CLS_gRetencionesInfo
    ''' </summary>
    Public Function GetEntityObjects() As List(Of EntityObjects.CLS_gRetencionesInfo)
        ' Each row goes through the single-row overload, which repeats the table lookup once per
        ' row on the instance connection; a table with no rows yields Nothing rather than an empty
        ' list.
        Try
            Dim MaestraDAL As New CLS_MAESTRA
            MaestraDAL.ConnectionString = _ConnectionStringDB
            _TableName = MaestraDAL.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(_TableName) Then

                ' The query runs on ConnectionString, which only wraps _ConnectionStringDB, so it
                ' targets the same database the table name was looked up on.
                Dim dt As System.Data.DataTable = ExecuteDatatable(String.Format("SELECT * FROM {0}", _TableName), ConnectionString)
                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        Dim gRetencionesList As New List(Of EntityObjects.CLS_gRetencionesInfo)
                        For Each Row As DataRow In dt.Rows
                            gRetencionesList.Add(GetEntityObjects(Row))
                        Next
                        Return gRetencionesList
                    End If
                End If
            End If
        Catch ex As Exception : Throw New Exception(ex.Message) : End Try
        ' Callers must test for Nothing, which covers both an unresolved table and an empty one.
        Return Nothing
    End Function

    ''' <summary>
    ''' Id is formatted as an Integer into the WHERE clause, so for Id 15 the statement is "SELECT *
    ''' FROM &lt;table&gt; WHERE Id = 15"; only the first returned row is mapped.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Id As Integer) As EntityObjects.CLS_gRetencionesInfo

        Try
            Dim MaestraDAL As New CLS_MAESTRA
            MaestraDAL.ConnectionString = _ConnectionStringDB
            _TableName = MaestraDAL.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(_TableName) Then

                Dim dt As DataTable = ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE Id = {1}", _TableName, Id), ConnectionString)
                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then

                        Return GetEntityObjects(dt.Rows(0))

                    End If
                End If
            End If

        Catch ex As Exception : Throw ex : End Try
        ' Reached for an unresolved table or no matching row; errors above are rethrown as the
        ' caught exception object itself, not wrapped in a new Exception as the other methods do.
        Return Nothing

    End Function

#End Region

#Region " Insert "
    ''' <summary>
    ''' Insert a new gRetenciones in a system.book entity.
    ''' </summary>
    Public Function Insert(ByVal gRetencionesInfo As EntityObjects.CLS_gRetencionesInfo) As Integer
        ' Id is not sent, so the stored row's Id is not taken from the entity; the other four
        ' properties are converted to strings and tagged with a field type for InsertinBook.
        ' Returns InsertinBook's result, or 0 when the entity is Nothing or the table name is
        ' blank.
        Try
            Dim MaestraDAL As New CLS_MAESTRA
            MaestraDAL.ConnectionString = _ConnectionStringDB
            _TableName = MaestraDAL.GetHeaderTableName(BookName)
            ' A Nothing entity skips everything and falls through to the final Return 0, so
            ' callers cannot tell it apart from an unresolved table.
            If Not gRetencionesInfo Is Nothing Then
                With gRetencionesInfo
                    Dim FieldValues As New List(Of CLS_FieldValues)
                    FieldValues.Add(New CLS_FieldValues(FieldName.IdComprobante, CStr(.IdComprobante), eBOOK.DataLayer.ModEnums.FieldType.FldInteger))
                    FieldValues.Add(New CLS_FieldValues(FieldName.Clave_Impuesto, .Clave_Impuesto, eBOOK.DataLayer.ModEnums.FieldType.FldString))
                    FieldValues.Add(New CLS_FieldValues(FieldName.impuesto, .impuesto, eBOOK.DataLayer.ModEnums.FieldType.FldString))
                    FieldValues.Add(New CLS_FieldValues(FieldName.importe, CStr(.importe), eBOOK.DataLayer.ModEnums.FieldType.FldInteger))
                    ' The resolved table name only gates the call; InsertinBook receives the book
                    ' name, not the table name.
                    If Not String.IsNullOrWhiteSpace(_TableName) Then
                        Return InsertinBook(BookName, FieldValues,,ConnectionString)
                    Else
                        Return 0
                    End If
                End With
            End If
        Catch ex As Exception : Throw New Exception(ex.Message) : End Try
        Return 0
    End Function
    ''' <summary>
    ''' Uses the supplied connection string for both the lookup and the insert, leaving the instance
    ''' ConnectionString unchanged.
    ''' </summary>
    Public Function Insert(ByVal gRetencionesInfo As EntityObjects.CLS_gRetencionesInfo, ByVal ConnectionStringDB As String) As Integer
        Try
            Dim MaestraDAL As New CLS_MAESTRA
            MaestraDAL.ConnectionString = ConnectionStringDB
            _TableName = MaestraDAL.GetHeaderTableName(BookName)
            If Not gRetencionesInfo Is Nothing Then
                With gRetencionesInfo
                    Dim FieldValues As New List(Of CLS_FieldValues)
                    FieldValues.Add(New CLS_FieldValues(FieldName.IdComprobante, CStr(.IdComprobante), eBOOK.DataLayer.ModEnums.FieldType.FldInteger))
                    FieldValues.Add(New CLS_FieldValues(FieldName.Clave_Impuesto, .Clave_Impuesto, eBOOK.DataLayer.ModEnums.FieldType.FldString))
                    FieldValues.Add(New CLS_FieldValues(FieldName.impuesto, .impuesto, eBOOK.DataLayer.ModEnums.FieldType.FldString))
                    FieldValues.Add(New CLS_FieldValues(FieldName.importe, CStr(.importe), eBOOK.DataLayer.ModEnums.FieldType.FldInteger))
                    If Not String.IsNullOrWhiteSpace(_TableName) Then
                        ' MaestraDAL.ConnectionString holds the argument, so the insert goes to
                        ' the same database the table was resolved on.
                        Return InsertinBook(BookName, FieldValues,,MaestraDAL.ConnectionString)
                    Else
                        Return 0
                    End If
                End With
            End If
        Catch ex As Exception : Throw New Exception(ex.Message) : End Try
        Return 0
    End Function
    ''' <summary>
    ''' Column names come from the caller's FieldNames, which hides the property of the same name;
    ''' the table lookup and the insert use the instance connection.
    ''' </summary>
    Public Function Insert(ByVal gRetencionesInfo As EntityObjects.CLS_gRetencionesInfo, ByVal FieldName As EntityObjects.CLS_gRetencionesInfo.FieldNames) As Integer
        Try
            Dim MaestraDAL As New CLS_MAESTRA
            MaestraDAL.ConnectionString = _ConnectionStringDB
            _TableName = MaestraDAL.GetHeaderTableName(BookName)
            If Not gRetencionesInfo Is Nothing Then
                With gRetencionesInfo
                    Dim FieldValues As New List(Of CLS_FieldValues)
                    FieldValues.Add(New CLS_FieldValues(FieldName.IdComprobante, CStr(.IdComprobante), eBOOK.DataLayer.ModEnums.FieldType.FldInteger))
                    FieldValues.Add(New CLS_FieldValues(FieldName.Clave_Impuesto, .Clave_Impuesto, eBOOK.DataLayer.ModEnums.FieldType.FldString))
                    FieldValues.Add(New CLS_FieldValues(FieldName.impuesto, .impuesto, eBOOK.DataLayer.ModEnums.FieldType.FldString))
                    FieldValues.Add(New CLS_FieldValues(FieldName.importe, CStr(.importe), eBOOK.DataLayer.ModEnums.FieldType.FldInteger))
                    If Not String.IsNullOrWhiteSpace(_TableName) Then
                        ' The literal matches the base BookName, but a subclass overriding
                        ' BookName would still insert into "gRetenciones" here.
                        Return InsertinBook("gRetenciones", FieldValues,,ConnectionString)
                    Else
                        Return 0
                    End If
                End With
            End If
        Catch ex As Exception : Throw New Exception(ex.Message) : End Try
        Return 0
    End Function
#End Region

#Region " Update "
    ''' <summary>
    ''' Update a gRetenciones in the system.book entity.
    ''' </summary>
    Public Function Update(ByVal gRetencionesInfo As EntityObjects.CLS_gRetencionesInfo) As Integer
        ' Sends the same four fields as Insert and passes .Id separately so UpdateinBook can
        ' target the row; Id itself is never changed. Returns UpdateinBook's result, or 0 for a
        ' Nothing entity or a blank table name.
        Try
            Dim MaestraDAL As New CLS_MAESTRA
            MaestraDAL.ConnectionString = _ConnectionStringDB
            _TableName = MaestraDAL.GetHeaderTableName(BookName)
            If Not gRetencionesInfo Is Nothing Then
                With gRetencionesInfo
                    Dim FieldValues As New List(Of CLS_FieldValues)
                    FieldValues.Add(New CLS_FieldValues(FieldName.IdComprobante, CStr(.IdComprobante), eBOOK.DataLayer.ModEnums.FieldType.FldInteger))
                    FieldValues.Add(New CLS_FieldValues(FieldName.Clave_Impuesto, .Clave_Impuesto, eBOOK.DataLayer.ModEnums.FieldType.FldString))
                    FieldValues.Add(New CLS_FieldValues(FieldName.impuesto, .impuesto, eBOOK.DataLayer.ModEnums.FieldType.FldString))
                    FieldValues.Add(New CLS_FieldValues(FieldName.importe, CStr(.importe), eBOOK.DataLayer.ModEnums.FieldType.FldInteger))
                    If Not String.IsNullOrWhiteSpace(_TableName) Then
                        ' The lookup and the update both use _ConnectionStringDB, so they run
                        ' against the same database.
                        Return UpdateinBook(BookName, FieldValues, , .Id, _ConnectionStringDB)
                    Else
                        Return 0
                    End If
                End With
            End If
        Catch ex As Exception : Throw New Exception(ex.Message) : End Try
        Return 0
    End Function
    ''' <summary>
    ''' The lookup and the update both run on the supplied connection string; the instance property
    ''' is not touched.
    ''' </summary>
    Public Function Update(ByVal gRetencionesInfo As EntityObjects.CLS_gRetencionesInfo, ByVal ConnectionStringDB As String) As Integer
        Try
            Dim MaestraDAL As New CLS_MAESTRA
            MaestraDAL.ConnectionString = ConnectionStringDB
            _TableName = MaestraDAL.GetHeaderTableName(BookName)
            If Not gRetencionesInfo Is Nothing Then
                With gRetencionesInfo
                    Dim FieldValues As New List(Of CLS_FieldValues)
                    FieldValues.Add(New CLS_FieldValues(FieldName.IdComprobante, CStr(.IdComprobante), eBOOK.DataLayer.ModEnums.FieldType.FldInteger))
                    FieldValues.Add(New CLS_FieldValues(FieldName.Clave_Impuesto, .Clave_Impuesto, eBOOK.DataLayer.ModEnums.FieldType.FldString))
                    FieldValues.Add(New CLS_FieldValues(FieldName.impuesto, .impuesto, eBOOK.DataLayer.ModEnums.FieldType.FldString))
                    FieldValues.Add(New CLS_FieldValues(FieldName.importe, CStr(.importe), eBOOK.DataLayer.ModEnums.FieldType.FldInteger))
                    If Not String.IsNullOrWhiteSpace(_TableName) Then
                        Return UpdateinBook(BookName, FieldValues, , .Id, MaestraDAL.ConnectionString)
                    Else
                        Return 0
                    End If
                End With
            End If
        Catch ex As Exception : Throw New Exception(ex.Message) : End Try
        Return 0
    End Function
    ''' <summary>
    ''' Caller-supplied column names hide the FieldName property, and the book is named by a
    ''' literal, so an override of BookName is not followed.
    ''' </summary>
    Public Function Update(ByVal gRetencionesInfo As EntityObjects.CLS_gRetencionesInfo, ByVal FieldName As EntityObjects.CLS_gRetencionesInfo.FieldNames) As Integer
        Try
            Dim MaestraDAL As New CLS_MAESTRA
            MaestraDAL.ConnectionString = _ConnectionStringDB
            _TableName = MaestraDAL.GetHeaderTableName(BookName)
            If Not gRetencionesInfo Is Nothing Then
                With gRetencionesInfo
                    Dim FieldValues As New List(Of CLS_FieldValues)
                    FieldValues.Add(New CLS_FieldValues(FieldName.IdComprobante, CStr(.IdComprobante), eBOOK.DataLayer.ModEnums.FieldType.FldInteger))
                    FieldValues.Add(New CLS_FieldValues(FieldName.Clave_Impuesto, .Clave_Impuesto, eBOOK.DataLayer.ModEnums.FieldType.FldString))
                    FieldValues.Add(New CLS_FieldValues(FieldName.impuesto, .impuesto, eBOOK.DataLayer.ModEnums.FieldType.FldString))
                    FieldValues.Add(New CLS_FieldValues(FieldName.importe, CStr(.importe), eBOOK.DataLayer.ModEnums.FieldType.FldInteger))
                    If Not String.IsNullOrWhiteSpace(_TableName) Then
                        Return UpdateinBook("gRetenciones", FieldValues, , .Id, _ConnectionStringDB)
                    Else
                        Return 0
                    End If
                End With
            End If
        Catch ex As Exception : Throw New Exception(ex.Message) : End Try
        Return 0
    End Function
#End Region


#Region " Delete "
    Public Function Delete(ByVal Id As Integer) As Integer
        Try
            Dim MaestraDAL As New CLS_MAESTRA
            MaestraDAL.ConnectionString = _ConnectionStringDB
            _TableName = MaestraDAL.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(_TableName) Then
                Return CType(ExecuteScalar(String.Format("DELETE FROM {0} WHERE Id = {1}; SELECT @@ROWCOUNT", _TableName, Id), ConnectionString, 0), Integer)
            End If
        Catch ex As Exception : Throw New Exception(ex.Message) : End Try
        ' Also returned when the table name cannot be resolved, so 0 does not distinguish a
        ' missing row from a missing table.
        Return 0
    End Function
#End Region


End Class
End Namespace

' Reads and writes addenda records kept in the eFact_Addendas book. Insert and Update turn a
' CLS_AddendaInfo into a list of tagged CLS_FieldValues for the book helpers, and the read methods
' turn result rows back into entities. Each query first asks CLS_MAESTRA for the book's header
' table name, using the same connection string, and then fills a template from AddendasBook.Sql
' with that name and the filter values. Quoted text values pass through EscapeSqlValue, and all
' row-to-entity mapping goes through AddendaRowtToInfo. Every method reads the ConnectionString
' inherited from CLS_BaseDataObject.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Namespace DataLayer
Public Class CLS_AddendaDAO
    Inherits CLS_BaseDataObject
    ''' <summary>
    ''' Book name given to InsertinBook, UpdateinBook and GetHeaderTableName; changing it points
    ''' every method in the class at a different book.
    ''' </summary>
    Public Const BookName As String = "eFact_Addendas"

    ''' <summary>
    ''' Builds one CLS_FieldValues per column and returns the integer that Functions.InsertinBook
    ''' gives back. Id is not sent. Non-string properties are converted with CStr, so every value
    ''' travels as text and its FieldType says how to treat it; for example, IsAddendaGeneral True
    ''' is sent as "True" typed Boolean.
    ''' </summary>
    Public Function Insert(ByVal AddendaInfo As EntityObjects.CLS_AddendaInfo) As Integer
        Try
            Dim FieldValuesCollection As New List(Of CLS_FieldValues)
            FieldValuesCollection.Add(New CLS_FieldValues(AddendasBook.Tags.Rfc, AddendaInfo.Rfc, FieldType.Alfanumerico))
            FieldValuesCollection.Add(New CLS_FieldValues(AddendasBook.Tags.NombreComercial, AddendaInfo.NombreComercial, FieldType.Alfanumerico))
            FieldValuesCollection.Add(New CLS_FieldValues(AddendasBook.Tags.TipoComprobante, AddendaInfo.TipoComprobante, FieldType.NumericoEntero))
            FieldValuesCollection.Add(New CLS_FieldValues(AddendasBook.Tags.AddendaXmlFile, AddendaInfo.AddendaXmlFile, FieldType.Alfanumerico))
            FieldValuesCollection.Add(New CLS_FieldValues(AddendasBook.Tags.AddendaType, CStr(AddendaInfo.AddendaType), FieldType.Alfanumerico))
            FieldValuesCollection.Add(New CLS_FieldValues(AddendasBook.Tags.AddendaBookId, CStr(AddendaInfo.AddendaBookId), FieldType.NumericoEntero))
            FieldValuesCollection.Add(New CLS_FieldValues(AddendasBook.Tags.AdddendaViewId, CStr(AddendaInfo.AdddendaViewId), FieldType.NumericoEntero))
            FieldValuesCollection.Add(New CLS_FieldValues(AddendasBook.Tags.AddendaComplemento, AddendaInfo.AddendaComplemento, FieldType.NumericoEntero))
            FieldValuesCollection.Add(New CLS_FieldValues(AddendasBook.Tags.IsAddendaGeneral, CStr(AddendaInfo.IsAddendaGeneral), FieldType.Boolean))
            Return Functions.InsertinBook(BookName, FieldValuesCollection, Nothing, Me.ConnectionString)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sends the same columns as Insert, with the primary key added first under
    ''' GenericBook.PrimaryKeyField. The Id is also passed separately to UpdateinBook, so both uses
    ''' must stay in step. Returns the helper's integer result.
    ''' </summary>
    Public Function Update(ByVal AddendaInfo As EntityObjects.CLS_AddendaInfo) As Integer
        Try
            Dim FieldValuesCollection As New List(Of CLS_FieldValues)
            FieldValuesCollection.Add(New CLS_FieldValues(GenericBook.PrimaryKeyField, CStr(AddendaInfo.Id), FieldType.NumericoEntero))
            FieldValuesCollection.Add(New CLS_FieldValues(AddendasBook.Tags.Rfc, AddendaInfo.Rfc, FieldType.Alfanumerico))
            FieldValuesCollection.Add(New CLS_FieldValues(AddendasBook.Tags.NombreComercial, AddendaInfo.NombreComercial, FieldType.Alfanumerico))
            FieldValuesCollection.Add(New CLS_FieldValues(AddendasBook.Tags.TipoComprobante, AddendaInfo.TipoComprobante, FieldType.NumericoEntero))
            FieldValuesCollection.Add(New CLS_FieldValues(AddendasBook.Tags.AddendaXmlFile, AddendaInfo.AddendaXmlFile, FieldType.Alfanumerico))
            FieldValuesCollection.Add(New CLS_FieldValues(AddendasBook.Tags.AddendaType, CStr(AddendaInfo.AddendaType), FieldType.Alfanumerico))
            FieldValuesCollection.Add(New CLS_FieldValues(AddendasBook.Tags.AddendaBookId, CStr(AddendaInfo.AddendaBookId), FieldType.NumericoEntero))
            FieldValuesCollection.Add(New CLS_FieldValues(AddendasBook.Tags.AdddendaViewId, CStr(AddendaInfo.AdddendaViewId), FieldType.NumericoEntero))
            FieldValuesCollection.Add(New CLS_FieldValues(AddendasBook.Tags.AddendaComplemento, AddendaInfo.AddendaComplemento, FieldType.NumericoEntero))
            FieldValuesCollection.Add(New CLS_FieldValues(AddendasBook.Tags.IsAddendaGeneral, CStr(AddendaInfo.IsAddendaGeneral), FieldType.Boolean))
            Return Functions.UpdateinBook(BookName, FieldValuesCollection, Nothing, AddendaInfo.Id, Me.ConnectionString)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Looks up one addenda by Rfc and TipoComprobante only; the other properties of the argument
    ''' are ignored. Returns Nothing when no row comes back. With one row, that row is used. With
    ''' several rows, they are narrowed in memory by AddendasBook.ActiveFilter and the first match
    ''' is taken, or row 0 if none match. For example, three rows with one passing the filter yield
    ''' that row, and three rows with none passing yield row 0.
    ''' </summary>
    Public Function GetAddenda(ByVal AddendaInfo As EntityObjects.CLS_AddendaInfo) As EntityObjects.CLS_AddendaInfo
        Try
            Dim _addendaTable As DataTable
            Dim _sqlFilter As String
            Dim _tableName As String = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)
            ' The template's placeholders are filled in this order: table, Rfc column, escaped
            ' Rfc, TipoComprobante column, escaped TipoComprobante text.
            _sqlFilter = String.Format(AddendasBook.Sql.SelectAddendaEspecifica, _tableName, AddendasBook.Tags.Rfc, EscapeSqlValue(AddendaInfo.Rfc), AddendasBook.Tags.TipoComprobante, EscapeSqlValue(AddendaInfo.TipoComprobante.ToString))
            _addendaTable = SqlHelper.ExecuteDatatable(_sqlFilter, Me.ConnectionString)
            Dim _Addendarow As DataRow
            Dim _AddendaResultInfo As CLS_AddendaInfo = Nothing
            If Not _addendaTable Is Nothing AndAlso _addendaTable.Rows.Count > 0 Then
                If _addendaTable.Rows.Count = 1 Then
                    _Addendarow = _addendaTable.Rows(0)
                Else
                    Dim _RowCollection As DataRow()
                    ' DataTable.Select runs against the rows already loaded, with no sort and
                    ' current rows only, so no second database query is made.
                    _RowCollection = _addendaTable.Select(String.Format(AddendasBook.ActiveFilter, AddendasBook.Tags.TipoComprobante, AddendaInfo.TipoComprobante), String.Empty, DataViewRowState.CurrentRows)
                    If _RowCollection.Length > 0 Then
                        _Addendarow = _RowCollection(0)
                    Else
                        _Addendarow = _addendaTable.Rows(0)
                    End If
                End If
                _AddendaResultInfo = AddendaRowtToInfo(_Addendarow)
            End If
            Return _AddendaResultInfo
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the raw table from the SelectAddendas template through the base class's
    ''' ExecuteDatatable, without mapping rows to entities; callers get whatever columns that
    ''' template selects.
    ''' </summary>
    Public Function GetAddendasTable() As DataTable
        Try
            Dim _sql As String, _tableName As String
            _tableName = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)
            _sql = String.Format(AddendasBook.Sql.SelectAddendas, _tableName)
            Return Me.ExecuteDatatable(_sql, Nothing, Nothing)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Maps every row of the SelectAddendaTemplates query through AddendaRowtToInfo. Unlike FindBy,
    ''' this returns an empty list, not Nothing, when there is no table or no rows.
    ''' </summary>
    Public Function GetAddendaTemplates() As List(Of EntityObjects.CLS_AddendaInfo)
        Try
            Dim _sql As String, _tableName As String, _addendasTable As DataTable
            Dim _addendasList As List(Of EntityObjects.CLS_AddendaInfo)
            _tableName = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)
            _sql = String.Format(AddendasBook.Sql.SelectAddendaTemplates, _tableName)
            _addendasTable = Me.ExecuteDatatable(_sql, Nothing, Nothing)
            _addendasList = New List(Of EntityObjects.CLS_AddendaInfo)
            If Not (_addendasTable Is Nothing) Then
                If _addendasTable.Rows.Count > 0 Then
                    For Each _addendarow As DataRow In _addendasTable.Rows
                        _addendasList.Add(AddendaRowtToInfo(_addendarow))
                    Next
                End If
            End If
            Return _addendasList
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Query by example. Each property of the argument is compared with a freshly constructed
    ''' CLS_AddendaInfo, and only properties that differ from what a new instance holds become
    ''' conditions, so a property cannot be searched for its initial value. For example, setting Rfc
    ''' and IsAddendaGeneral on an otherwise fresh instance gives two conditions joined by AND.
    ''' Returns Nothing for a Nothing argument or no matching rows, otherwise a list.
    ''' </summary>
    Public Function FindBy(AddendaInfo As EntityObjects.CLS_AddendaInfo) As List(Of EntityObjects.CLS_AddendaInfo)
        Try
            Dim _filter As String
            Dim _AddendaResult As List(Of EntityObjects.CLS_AddendaInfo) = Nothing
            If Not (AddendaInfo Is Nothing) Then
                Dim _AddendaControl As New EntityObjects.CLS_AddendaInfo
                Dim _AddendaRowResult As EntityObjects.CLS_AddendaInfo
                _filter = String.Empty
                ' The IIf adds SqlHelper.AND_OPERATOR only once _filter already holds a condition,
                ' so the first condition has no leading operator.
                If _AddendaControl.Id <> AddendaInfo.Id Then _filter = CStr(_filter & IIf(_filter.Trim() = String.Empty, String.Empty, SqlHelper.AND_OPERATOR) & String.Format(AddendasBook.Filters.AddendaById, AddendaInfo.Id))

                If _AddendaControl.Rfc <> AddendaInfo.Rfc Then _filter = CStr(_filter & IIf(_filter.Trim() = String.Empty, String.Empty, SqlHelper.AND_OPERATOR) & String.Format(AddendasBook.Filters.AddendaByRfc, EscapeSqlValue(AddendaInfo.Rfc)))

                If _AddendaControl.NombreComercial <> AddendaInfo.NombreComercial Then _filter = CStr(_filter & IIf(_filter.Trim() = String.Empty, String.Empty, SqlHelper.AND_OPERATOR) & String.Format(AddendasBook.Filters.AddendaByNombreComercial, EscapeSqlValue(AddendaInfo.NombreComercial)))
                ' The remaining properties share the generic AddendByFieldFilter template, with
                ' the column tag as first argument and the value as second. The text values
                ' TipoComprobante and AddendaComplemento are escaped, while the numeric ones are
                ' formatted directly.
                If _AddendaControl.TipoComprobante <> AddendaInfo.TipoComprobante Then _filter = CStr(_filter & IIf(_filter.Trim() = String.Empty, String.Empty, SqlHelper.AND_OPERATOR) & String.Format(AddendasBook.Filters.AddendByFieldFilter, AddendasBook.Tags.TipoComprobante, EscapeSqlValue(AddendaInfo.TipoComprobante)))

                If _AddendaControl.AddendaXmlFile <> AddendaInfo.AddendaXmlFile Then _filter = CStr(_filter & IIf(_filter.Trim() = String.Empty, String.Empty, SqlHelper.AND_OPERATOR) & String.Format(AddendasBook.Filters.AddendaByXmlFile, EscapeSqlValue(AddendaInfo.AddendaXmlFile)))
                If _AddendaControl.AddendaType <> AddendaInfo.AddendaType Then _filter = CStr(_filter & IIf(_filter.Trim() = String.Empty, String.Empty, SqlHelper.AND_OPERATOR) & String.Format(AddendasBook.Filters.AddendByFieldFilter, AddendasBook.Tags.AddendaType, AddendaInfo.AddendaType))
                If _AddendaControl.AddendaBookId <> AddendaInfo.AddendaBookId Then _filter = CStr(_filter & IIf(_filter.Trim() = String.Empty, String.Empty, SqlHelper.AND_OPERATOR) & String.Format(AddendasBook.Filters.AddendByFieldFilter, AddendasBook.Tags.AddendaBookId, AddendaInfo.AddendaBookId))
                If _AddendaControl.AdddendaViewId <> AddendaInfo.AdddendaViewId Then _filter = CStr(_filter & IIf(_filter.Trim() = String.Empty, String.Empty, SqlHelper.AND_OPERATOR) & String.Format(AddendasBook.Filters.AddendByFieldFilter, AddendasBook.Tags.AdddendaViewId, AddendaInfo.AdddendaViewId))
                If _AddendaControl.AddendaComplemento <> AddendaInfo.AddendaComplemento Then _filter = CStr(_filter & IIf(_filter.Trim() = String.Empty, String.Empty, SqlHelper.AND_OPERATOR) & String.Format(AddendasBook.Filters.AddendByFieldFilter, AddendasBook.Tags.AddendaComplemento, EscapeSqlValue(AddendaInfo.AddendaComplemento)))
                ' The boolean is written into the filter as 1 or 0, whereas Insert and Update send
                ' it as CStr text typed Boolean.
                If _AddendaControl.IsAddendaGeneral <> AddendaInfo.IsAddendaGeneral Then _filter = CStr(_filter & IIf(_filter.Trim() = String.Empty, String.Empty, SqlHelper.AND_OPERATOR) & String.Format(AddendasBook.Filters.AddendByFieldFilter, AddendasBook.Tags.IsAddendaGeneral, If(AddendaInfo.IsAddendaGeneral, 1, 0)))

                Dim _sqlFilter As String
                Dim _tableName As String = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)
                ' The assembled condition string fills the placeholder that follows the table
                ' name.
                _sqlFilter = String.Format(AddendasBook.Sql.SelectAddendaByFilter, _tableName, _filter)

                Dim _AddendasTable As DataTable = SqlHelper.ExecuteDatatable(_sqlFilter, Me.ConnectionString)
                If Not (_AddendasTable Is Nothing) AndAlso _AddendasTable.Rows.Count > 0 Then
                    _AddendaResult = New List(Of EntityObjects.CLS_AddendaInfo)
                    For Each _rowResult As DataRow In _AddendasTable.Rows
                        _AddendaRowResult = AddendaRowtToInfo(_rowResult)
                        _AddendaResult.Add(_AddendaRowResult)
                    Next
                End If
            End If
            Return _AddendaResult
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a quoted SQL literal; for example,
    ''' AB'C becomes AB''C. A Nothing value returns Nothing, which String.Format places as an empty
    ''' string.
    ''' </summary>
    Private Shared Function EscapeSqlValue(ByVal value As String) As String
        If value Is Nothing Then Return Nothing
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Builds a new entity from one row, reading columns by their AddendasBook.Tags names, so the
    ''' row must contain every one of those columns. DBNull values fall back as follows: Id,
    ''' AddendaType and AddendaBookId become 0; Rfc, NombreComercial and AddendaXmlFile become an
    ''' empty string; TipoComprobante, AdddendaViewId and IsAddendaGeneral keep what a new instance
    ''' holds.
    ''' </summary>
    Private Function AddendaRowtToInfo(ByVal AddendaRow As DataRow) As EntityObjects.CLS_AddendaInfo
        Try
            Dim _AddendaResult As New EntityObjects.CLS_AddendaInfo()
            With _AddendaResult
                ' The key is read through AddendasBook.Tags.PrimaryKey, while Update writes it
                ' through GenericBook.PrimaryKeyField.
                .Id = CInt(IIf(Not IsDBNull(AddendaRow.Item(AddendasBook.Tags.PrimaryKey)), AddendaRow.Item(AddendasBook.Tags.PrimaryKey), 0))
                .Rfc = CStr(IIf(Not IsDBNull(AddendaRow.Item(AddendasBook.Tags.Rfc)), AddendaRow.Item(AddendasBook.Tags.Rfc), String.Empty))
                .NombreComercial = CStr(IIf(Not IsDBNull(AddendaRow.Item(AddendasBook.Tags.NombreComercial)), AddendaRow.Item(AddendasBook.Tags.NombreComercial), String.Empty))
                If Not IsDBNull(AddendaRow.Item(AddendasBook.Tags.TipoComprobante)) Then
                    .TipoComprobante = CStr(AddendaRow.Item(AddendasBook.Tags.TipoComprobante))
                End If
                .AddendaXmlFile = CStr(IIf(Not IsDBNull(AddendaRow.Item(AddendasBook.Tags.AddendaXmlFile)), AddendaRow.Item(AddendasBook.Tags.AddendaXmlFile), String.Empty))
                .AddendaType = CInt(IIf(Not IsDBNull(AddendaRow.Item(AddendasBook.Tags.AddendaType)), AddendaRow.Item(AddendasBook.Tags.AddendaType), 0))
                .AddendaBookId = CInt(IIf(Not IsDBNull(AddendaRow.Item(AddendasBook.Tags.AddendaBookId)), AddendaRow.Item(AddendasBook.Tags.AddendaBookId), 0))
                If Not IsDBNull(AddendaRow.Item(AddendasBook.Tags.AdddendaViewId)) Then
                    .AdddendaViewId = CInt(AddendaRow.Item(AddendasBook.Tags.AdddendaViewId))
                End If
                ' A DBNull AddendaComplemento becomes the text "0", because the integer fallback
                ' passes through CStr.
                .AddendaComplemento = CStr(IIf(Not IsDBNull(AddendaRow.Item(AddendasBook.Tags.AddendaComplemento)), AddendaRow.Item(AddendasBook.Tags.AddendaComplemento), 0))
                If Not IsDBNull(AddendaRow.Item(AddendasBook.Tags.IsAddendaGeneral)) Then
                    .IsAddendaGeneral = CBool(AddendaRow.Item(AddendasBook.Tags.IsAddendaGeneral))
                End If
            End With
            Return _AddendaResult
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function GetAddendaDocumentId(ByVal BookId As Integer, ByVal OperationId As Integer, ByVal OperationBookId As Integer) As Integer
        Dim _result As Integer
        Return _result
    End Function

    Public Function GetAddendaDocumentIdTable(ByVal BookId As Integer, ByVal OperationId As Integer, ByVal OperationBookId As Integer) As DataTable
        Dim _result As DataTable = Nothing
        Return _result
    End Function

    ''' <summary>
    ''' Runs the AlterTableLogoTipoCFDI template through SqlHelper.ExecuteNonQuery against the
    ''' book's header table, with the AddendaXmlFile column tag as second argument; any failure is
    ''' rethrown to the caller.
    ''' </summary>
    Public Sub AlterTableFieldAddenda()
        Try
            Dim _table As String
            _table = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)
            SqlHelper.ExecuteNonQuery(String.Format(AddendasBook.Sql.AlterTableLogoTipoCFDI, _table, AddendasBook.Tags.AddendaXmlFile), Me.ConnectionString)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
End Class
End Namespace

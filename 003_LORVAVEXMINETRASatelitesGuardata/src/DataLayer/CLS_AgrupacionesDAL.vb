' Reads and writes grouping records stored in the book "gAgrupaciones" and converts between table
' rows and CLS_AgrupacionesInfo entities. Every operation first asks DL.CLS_MAESTRA for the book's
' header table name, using this instance's connection string, then builds SQL text against that
' table and runs it through SqlHelper or a supplied CLS_SqlCommandWithTransaction. Each read that
' yields entities sends its rows through GetEntityObjects(Row). Insert and Update build a
' CLS_FieldValues list and hand it to DL.Functions. The connection string comes from CONFIG at
' construction when it is not blank, and it can be replaced through ConnectionString before any
' call.
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports DL = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Namespace DataLayer
Public Class CLS_AgrupacionesDAL
    ''' <summary>
    ''' Has the same text that BookName returns. The queries read the Overridable BookName property,
    ''' not this constant, so a subclass can point them at another book.
    ''' </summary>
    Public Const m_BookName As String = "gAgrupaciones"
    ''' <summary>
    ''' This is overwritten by every read, delete, insert and update.
    ''' </summary>
    Dim m_HeaderTableName As String = String.Empty
    ''' <summary>
    ''' Stored as Object and handed back through FieldName, which converts it to FieldNames on each
    ''' read. Its members supply the column names that every query and mapping uses.
    ''' </summary>
    Dim m_FieldName As Object = New EntityObjects.CLS_AgrupacionesInfo.FieldNames
    ''' <summary>
    ''' Stays Nothing when CONFIG gives a blank value, so the caller must then set ConnectionString
    ''' before any query.
    ''' </summary>
    Private m_ConnectionString As String
    Sub New()
        If Not String.IsNullOrWhiteSpace(CONFIG.SystemConnectionString) Then
            ConnectionString = CONFIG.SystemConnectionString
        End If
    End Sub
    Property ConnectionString As String
        Get
            Return m_ConnectionString
        End Get
        Set(ByVal value As String)
            m_ConnectionString = value
        End Set
    End Property
    Overridable ReadOnly Property BookName As String
        Get
            Return "gAgrupaciones"
        End Get
    End Property
    Overridable ReadOnly Property FieldName As EntityObjects.CLS_AgrupacionesInfo.FieldNames
        Get
            Return m_FieldName
        End Get
    End Property
    ''' <summary>
    ''' Copies each column only when it is not DBNull, so null columns keep the entity's default
    ''' values. The row must contain all eight columns; a missing one throws, and that error is
    ''' rethrown below.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Row As DataRow) As EntityObjects.CLS_AgrupacionesInfo
        Try
            Dim iNewEntity As New EntityObjects.CLS_AgrupacionesInfo
            With iNewEntity
                If Not IsDBNull(Row(FieldName.Id)) Then .Id = Row(FieldName.Id)
                If Not IsDBNull(Row(FieldName.Nombre)) Then .Nombre = Row(FieldName.Nombre)
                If Not IsDBNull(Row(FieldName.Descripcion)) Then .Descripcion = Row(FieldName.Descripcion)
                If Not IsDBNull(Row(FieldName.ParentId)) Then .ParentId = Row(FieldName.ParentId)
                If Not IsDBNull(Row(FieldName.PrintFormaName)) Then .PrintFormaName = Row(FieldName.PrintFormaName)
                If Not IsDBNull(Row(FieldName.Origen)) Then .Origen = Row(FieldName.Origen)
                If Not IsDBNull(Row(FieldName.TipoComprobante)) Then .TipoComprobante = Row(FieldName.TipoComprobante)
                If Not IsDBNull(Row(FieldName.IsDefault)) Then .IsDefault = Row(FieldName.IsDefault)
            End With
            Return iNewEntity
        Catch ex As Exception
            ' Callers receive a plain Exception that carries only the original message text, not
            ' the original exception type.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when the book has no header table or no row has this Id. For example, Id 15
    ''' and table T give "SELECT * FROM dbo.[T] WHERE T.Id = 15".
    ''' </summary>
    Public Function GetEntityObjects(ByVal Id As Integer) As EntityObjects.CLS_AgrupacionesInfo
        Try
            Dim iEntityInfo As New EntityObjects.CLS_gMaestraInfo
            Dim iEntityDal As New DL.CLS_MAESTRA
            iEntityDal.ConnectionString = Me.m_ConnectionString
            m_HeaderTableName = iEntityDal.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(m_HeaderTableName) Then
                Dim lstrSql As String = String.Format("SELECT * FROM dbo.[{0}] WHERE {0}.Id = {1}",
            m_HeaderTableName, Id)
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(lstrSql, ConnectionString, 0)
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        ' Ids are taken to be unique, so only the first row is mapped.
                        Return GetEntityObjects(dt.Rows(0))
                    End If
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing, not an empty list, when the header table is missing or holds zero rows, so
    ''' callers must check for Nothing before they iterate.
    ''' </summary>
    Public Function GetEntityObjects() As List(Of EntityObjects.CLS_AgrupacionesInfo)
        Try
            Dim iEntityDal As New DL.CLS_MAESTRA
            iEntityDal.ConnectionString = Me.m_ConnectionString
            m_HeaderTableName = iEntityDal.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(m_HeaderTableName) Then
                Dim lstrSql As String = String.Format("SELECT * FROM dbo.[{0}]", m_HeaderTableName)
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(lstrSql, ConnectionString)
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        Dim iNewList As New List(Of EntityObjects.CLS_AgrupacionesInfo)
                        For Each row As DataRow In dt.Rows
                            iNewList.Add(GetEntityObjects(row))
                        Next
                        Return iNewList
                    End If
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Finds the grouping whose Origen and TipoComprobante match exactly and whose Nombre ends with
    ''' "Sin Clasificar". Unlike the other reads, a missing header table raises "No se ha definido
    ''' el libro gAgrupaciones" instead of returning Nothing.
    ''' </summary>
    Public Function GetAgrupacionSinClasificar(ByVal Origen As String, ByVal TipoComprobante As String) As EntityObjects.CLS_AgrupacionesInfo
        Try
            Dim iEntityInfo As New EntityObjects.CLS_gMaestraInfo
            Dim iEntityDal As New DL.CLS_MAESTRA
            iEntityDal.ConnectionString = Me.m_ConnectionString
            m_HeaderTableName = iEntityDal.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(m_HeaderTableName) Then
                ' Placeholders {3} to {5} are column names from FieldName, and {1} and {2} are the
                ' values with single quotes doubled, so O'X becomes 'O''X'. The LIKE pattern
                ' accepts any prefix, so "Gastos Sin Clasificar" qualifies. When several rows
                ' match, only the first is returned.
                Dim lstrSql As String = String.Format("SELECT * FROM dbo.[{0}] WHERE {3} = '{1}' AND {4} = '{2}' AND {5} LIKE '%Sin Clasificar'",
                                                      m_HeaderTableName, Replace(Origen, "'", "''"), Replace(TipoComprobante, "'", "''"), FieldName.Origen, FieldName.TipoComprobante, FieldName.Nombre)
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(lstrSql, ConnectionString)
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        Return GetEntityObjects(dt.Rows(0))
                    End If
                End If
            Else
                Throw New Exception("No se ha definido el libro " & BookName)
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same query as the overload above, but both the table-name lookup and the SELECT go through
    ''' the given Transaction. There is no Try here, so exceptions reach the caller with their own
    ''' type.
    ''' </summary>
    Public Function GetAgrupacionSinClasificar(ByVal Origen As String, ByVal TipoComprobante As String, ByVal Transaction As CLS_SqlCommandWithTransaction) As EntityObjects.CLS_AgrupacionesInfo
        Dim iEntityInfo As New EntityObjects.CLS_gMaestraInfo
        Dim iEntityDal As New DL.CLS_MAESTRA
        m_HeaderTableName = iEntityDal.GetHeaderTableName(BookName, Transaction)
        If Not String.IsNullOrEmpty(m_HeaderTableName) Then
            Dim lstrSql As String = String.Format("SELECT * FROM dbo.[{0}] WHERE {3} = '{1}' AND {4} = '{2}' AND {5} LIKE '%Sin Clasificar'",
                                                  m_HeaderTableName, Replace(Origen, "'", "''"), Replace(TipoComprobante, "'", "''"), FieldName.Origen, FieldName.TipoComprobante, FieldName.Nombre)
            Dim dt As DataTable = Transaction.ExecuteDatable(lstrSql)
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    Return GetEntityObjects(dt.Rows(0))
                End If
            End If
        Else
            Throw New Exception("No se ha definido el libro " & BookName)
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the rows whose IsDefault column is nonzero, which are the rows Insert and Update
    ''' stored with 1. It returns Nothing when there is no table or no match.
    ''' </summary>
    Public Function GetAgreupacionesDefault() As List(Of EntityObjects.CLS_AgrupacionesInfo)
        Try
            Dim iEntityDal As New DL.CLS_MAESTRA
            iEntityDal.ConnectionString = Me.m_ConnectionString
            m_HeaderTableName = iEntityDal.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(m_HeaderTableName) Then
                ' The trailing vbTab only adds whitespace after the condition.
                Dim lstrSql As String = String.Format("SELECT * FROM dbo.{0} WHERE {0}.[{1}] != 0" & vbTab & "", m_HeaderTableName, FieldName.IsDefault)
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(lstrSql, ConnectionString, 0)
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        Dim iNewList As New List(Of EntityObjects.CLS_AgrupacionesInfo)
                        For Each row As DataRow In dt.Rows
                            iNewList.Add(GetEntityObjects(row))
                        Next
                        Return iNewList
                    End If
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the raw DataTable of rows whose Origen equals 'PRO', not entities, and Nothing when
    ''' the header table name is empty. Errors get a descriptive prefix in front of the original
    ''' message.
    ''' </summary>
    Public Function GetAgrupacionesProveedores() As DataTable
        Try
            Dim iEntityDal As New DL.CLS_MAESTRA
            iEntityDal.ConnectionString = Me.m_ConnectionString
            m_HeaderTableName = iEntityDal.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(m_HeaderTableName) Then
                Dim lstrSql As String = String.Format("SELECT * FROM dbo.{0} WHERE {0}.[{1}]= 'PRO' ", m_HeaderTableName, FieldName.Origen)
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(lstrSql, ConnectionString, 0)
                Return dt
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("No se pudo obtener las agrupacion de proveedores {0}", ex.Message))
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Maps seven fields and leaves out Id. ParentId is flagged fldNumber. The method returns
    ''' whatever InsertinBook returns, or 0 when the entity is Nothing.
    ''' </summary>
    Public Function Insert(ByVal AgrupacionInfo As EntityObjects.CLS_AgrupacionesInfo) As Integer
        Try
            If AgrupacionInfo IsNot Nothing Then
                With AgrupacionInfo
                    Dim iFieldsValues As New List(Of CLS_FieldValues)
                    iFieldsValues.Add(New CLS_FieldValues(FieldName.Nombre, .Nombre))
                    iFieldsValues.Add(New CLS_FieldValues(FieldName.Descripcion, .Descripcion))
                    iFieldsValues.Add(New CLS_FieldValues(FieldName.ParentId, .ParentId, DL.ModEnums.FieldType.fldNumber))
                    iFieldsValues.Add(New CLS_FieldValues(FieldName.PrintFormaName, .PrintFormaName))
                    iFieldsValues.Add(New CLS_FieldValues(FieldName.Origen, .Origen))
                    iFieldsValues.Add(New CLS_FieldValues(FieldName.TipoComprobante, .TipoComprobante))
                    ' IIf gives 1 for True and 0 for False, which matches the != 0 filter in
                    ' GetAgreupacionesDefault.
                    iFieldsValues.Add(New CLS_FieldValues(FieldName.IsDefault, IIf(.IsDefault, 1, 0)))
                    ' Nothing is inserted and 0 is returned when the book has no header table.
                    Dim iEntityDal As New DL.CLS_MAESTRA
                    iEntityDal.ConnectionString = Me.m_ConnectionString
                    m_HeaderTableName = iEntityDal.GetHeaderTableName(BookName)
                    If Not String.IsNullOrWhiteSpace(m_HeaderTableName) Then
                        ' InsertinBook receives the book name, not the resolved table name. The
                        ' table lookup only decides whether the call happens.
                        Return DL.Functions.InsertinBook(BookName, iFieldsValues, Nothing, ConnectionString)
                    End If
                End With
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Uses the same field list as Insert and identifies the row through .Id. When a column is
    ''' added, both lists have to change together.
    ''' </summary>
    Public Function Update(ByVal AgrupacionesInfo As EntityObjects.CLS_AgrupacionesInfo) As Integer
        Try
            If AgrupacionesInfo IsNot Nothing Then
                With AgrupacionesInfo
                    Dim iFieldsValues As New List(Of CLS_FieldValues)
                    iFieldsValues.Add(New CLS_FieldValues(FieldName.Nombre, .Nombre))
                    iFieldsValues.Add(New CLS_FieldValues(FieldName.Descripcion, .Descripcion))
                    iFieldsValues.Add(New CLS_FieldValues(FieldName.ParentId, .ParentId, DL.ModEnums.FieldType.fldNumber))
                    iFieldsValues.Add(New CLS_FieldValues(FieldName.PrintFormaName, .PrintFormaName))
                    iFieldsValues.Add(New CLS_FieldValues(FieldName.Origen, .Origen))
                    iFieldsValues.Add(New CLS_FieldValues(FieldName.TipoComprobante, .TipoComprobante))
                    iFieldsValues.Add(New CLS_FieldValues(FieldName.IsDefault, IIf(.IsDefault, 1, 0)))
                    ' Like Insert, this returns 0 when the book has no header table.
                    Dim iEntityDal As New DL.CLS_MAESTRA
                    iEntityDal.ConnectionString = Me.m_ConnectionString
                    m_HeaderTableName = iEntityDal.GetHeaderTableName(BookName)
                    If Not String.IsNullOrWhiteSpace(m_HeaderTableName) Then
                        ' UpdateinBook, like InsertinBook, receives the book name and this
                        ' instance's connection string.
                        Return DL.Functions.UpdateinBook(BookName, iFieldsValues, Nothing, .Id, Me.m_ConnectionString)
                    End If
                End With
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return 0
    End Function
    Function Delete(ByVal Id As Integer) As Integer
        Try
            Dim iEntityDal As New DL.CLS_MAESTRA
            iEntityDal.ConnectionString = Me.m_ConnectionString
            m_HeaderTableName = iEntityDal.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(m_HeaderTableName) Then
                Dim lstrSql As String = String.Format("DELETE {0} FROM dbo.{0} WHERE {0}.Id = {1}; SELECT @@ROWCOUNT",
                      m_HeaderTableName, Id)
                Return SqlHelper.ExecuteScalar(lstrSql, ConnectionString, 0)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Deletes only a row that the current user created, by matching _createdby against
    ''' gUsuario.Iniciales with its quotes doubled. It returns True as soon as the statement runs,
    ''' even if no row matched.
    ''' </summary>
    Public Function Delete(ByVal Id As Integer, ByVal Transaction As CLS_SqlCommandWithTransaction) As Boolean
        Try
            Dim iEntityDal As New DL.CLS_MAESTRA
            iEntityDal.ConnectionString = Me.m_ConnectionString
            ' The table-name lookup runs on this instance's connection string, outside the
            ' supplied transaction. Only the DELETE itself uses Transaction.
            m_HeaderTableName = iEntityDal.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(m_HeaderTableName) Then
                Dim lstrSql As String = String.Format("DELETE {0}  FROM dbo.{0} WHERE {0}.Id = {1} AND {0}._createdby = '{2}'",
                      m_HeaderTableName, Id, Replace(gUsuario.Iniciales, "'", "''"))
                Transaction.ExecuteScalar(lstrSql)
                Return True
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns the Id of a row that matches all three values. ExecuteScalar reads the first column
    ''' of the first row, so when several rows match, only one Id comes back.
    ''' </summary>
    Public Function VerificaAgrupacionDefault(ByVal OrigenSat As String, ByVal TipoComprobanteSAT As String, ByVal NombreSat As String) As Integer
        Try
            Dim iEntityDal As New DL.CLS_MAESTRA
            iEntityDal.ConnectionString = Me.m_ConnectionString
            m_HeaderTableName = iEntityDal.GetHeaderTableName(BookName)
            Dim lstrSql As String = String.Format("SELECT {0}.Id FROM {0} WHERE {0}.[{4}] = '{1}' AND {0}.[{5}] = '{2}' AND {0}.[{6}] = '{3}'",
                                                   m_HeaderTableName, Replace(OrigenSat, "'", "''"), Replace(TipoComprobanteSAT, "'", "''"), Replace(NombreSat, "'", "''"), FieldName.Origen, FieldName.TipoComprobante, FieldName.Nombre)
            ' When no row matches, ExecuteScalar yields Nothing, which becomes 0 on conversion to
            ' Integer. Callers can therefore treat 0 as not found.
            Dim Agrup As Integer = SqlHelper.ExecuteScalar(lstrSql, ConnectionString, 0)
            Return Agrup
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
End Namespace

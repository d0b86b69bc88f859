Imports System.Data.SqlClient
Imports System.Globalization
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
    ''' <summary>
    ''' Escritura de registros de libro. Book es el nombre (String) o el Id del libro; el encabezado va a su HeaderTable
    ''' y cada fila de Details a su DetailTable con LinkColumn = Id del encabezado. Los campos FieldType.Key (y, al actualizar, la llave del libro) no se escriben.
    ''' </summary>
    Public Module Functions
        ''' <summary>
        ''' The connection string is handed to CLS_MAESTRA as given, without the Connection fallback
        ''' that the write methods apply.
        ''' </summary>
        Public Function GetHeaderTableName(ByVal BookName As String, Optional ByVal ConnectionString As String = "") As String
            Return New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
        End Function

        ''' <summary>
        ''' Returns the header table, the same value as GetHeaderTableName.
        ''' </summary>
        Public Function GetTableName(ByVal BookName As String, Optional ByVal ConnectionString As String = "") As String
            Return New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetTableName(BookName)
        End Function

        ''' <summary>Inserta el registro y sus detalles en una transacción; devuelve el Id nuevo.</summary>
        Public Function InsertinBook(ByVal Book As Object, ByVal Values As List(Of CLS_FieldValues), Optional ByVal Details As List(Of List(Of CLS_FieldValues)) = Nothing, Optional ByVal ConnectionString As String = "") As Integer
            ' Connection replaces an empty or Nothing string with the system connection. If the
            ' inner call throws, CommitTransaction is never reached.
            Using Transaction As New CLS_SqlCommandWithTransaction(Connection(ConnectionString))
                Dim Id As Integer = InsertinBook(Book, Values, Details, Transaction)
                Transaction.CommitTransaction()
                Return Id
            End Using
        End Function

        ''' <summary>
        ''' Runs inside the caller's transaction and does not commit; the caller must call
        ''' CommitTransaction.
        ''' </summary>
        Public Function InsertinBook(ByVal Book As Object, ByVal Values As List(Of CLS_FieldValues), ByVal Details As List(Of List(Of CLS_FieldValues)), ByVal Transaction As CLS_SqlCommandWithTransaction) As Integer
            ' The private GetBook throws for a book missing from the catalog, so HeaderTable is
            ' never empty past this line.
            Dim oBook As CLS_BookInfo = GetBook(Book, Transaction)
            Dim lParameters As New List(Of SqlParameter)
            ' InsertStatement fills lParameters as @p0, @p1, and so on. SCOPE_IDENTITY in the same
            ' batch returns the identity of this insert.
            Dim oResult As Object = Transaction.ExecuteScalar(InsertStatement(oBook.HeaderTable, Values, lParameters, Nothing) & "; SELECT CAST(SCOPE_IDENTITY() AS INT)", lParameters.ToArray)
            ' If SCOPE_IDENTITY yields NULL, Id becomes 0 and any details are linked to 0.
            Dim Id As Integer = If(IsDBNull(oResult), 0, CInt(oResult))
            InsertDetails(oBook, Id, Details, Transaction)
            Return Id
        End Function

        ''' <summary>Actualiza el registro Id; si Details no es Nothing, sus filas sustituyen a los detalles del registro. Devuelve las filas de encabezado afectadas.</summary>
        Public Function UpdateinBook(ByVal Book As Object, ByVal Values As List(Of CLS_FieldValues), Optional ByVal Details As List(Of List(Of CLS_FieldValues)) = Nothing, Optional ByVal Id As Long = 0, Optional ByVal ConnectionString As String = "") As Integer
            Using Transaction As New CLS_SqlCommandWithTransaction(Connection(ConnectionString))
                Dim Rows As Integer = UpdateinBook(Book, Values, Details, Id, Transaction)
                Transaction.CommitTransaction()
                Return Rows
            End Using
        End Function

        Public Function UpdateinBook(ByVal Book As Object, ByVal Values As List(Of CLS_FieldValues), ByVal Details As List(Of List(Of CLS_FieldValues)), ByVal Id As Long, ByVal Transaction As CLS_SqlCommandWithTransaction) As Integer
            Dim oBook As CLS_BookInfo = GetBook(Book, Transaction)
            ' @Id is added first, so field parameters start at @p1. With two fields, the names are
            ' @p1 and @p2.
            Dim lParameters As New List(Of SqlParameter) From {New SqlParameter("@Id", Id)}
            Dim lSet As New List(Of String)
            ' Key-type fields and the book's key column, compared case-insensitively, are skipped
            ' so the key is never rewritten.
            For Each oField As CLS_FieldValues In Values.Where(Function(f) f.FieldType <> ModEnums.FieldType.Key AndAlso Not String.Equals(f.FieldName, KeyColumn(oBook), StringComparison.OrdinalIgnoreCase))
                lParameters.Add(New SqlParameter("@p" & lParameters.Count, oField.GetSqlValue()))
                ' After Add, Count - 1 is the index of the parameter just added, which keeps the
                ' name in SET equal to the parameter name.
                lSet.Add(String.Format("[{0}] = @p{1}", oField.FieldName, lParameters.Count - 1))
            Next
            ' Returns the number of header rows changed; 0 when no row has that key.
            Dim Rows As Integer = Transaction.ExecuteNonQuery(String.Format("UPDATE [{0}] SET {1} WHERE [{2}] = @Id", oBook.HeaderTable, String.Join(", ", lSet), KeyColumn(oBook)), lParameters.ToArray)
            ' Nothing leaves the details untouched. An empty list deletes every detail row of the
            ' record and inserts none.
            If Details IsNot Nothing Then
                ' DetailTable throws when the book lacks a detail table or link column, after the
                ' header UPDATE has already run in this transaction.
                Transaction.ExecuteNonQuery(String.Format("DELETE FROM [{0}] WHERE [{1}] = @Id", DetailTable(oBook), oBook.LinkColumn), New SqlParameter("@Id", Id))
                ' Each new row gets LinkColumn = Id, so it replaces the deleted set.
                InsertDetails(oBook, Id, Details, Transaction)
            End If
            Return Rows
        End Function

        Public Function InsertRows(ByVal BookName As String, ByVal Fields As List(Of CLS_FieldValues), ByVal Details As List(Of List(Of CLS_FieldValues)), ByVal ConnectionString As String) As Integer
            Return InsertinBook(BookName, Fields, Details, ConnectionString)
        End Function

        Public Function InsertRows(ByVal BookName As String, ByVal Fields As List(Of CLS_FieldValues), ByVal Details As List(Of List(Of CLS_FieldValues)), ByVal Transaction As CLS_SqlCommandWithTransaction) As Integer
            ' Same as InsertinBook with a caller-owned transaction; the caller must commit.
            Return InsertinBook(BookName, Fields, Details, Transaction)
        End Function

        ''' <summary>El INSERT del registro como texto, con los valores como literales, para ejecutarlo aparte; ReturnIdentity le añade la consulta del Id nuevo.</summary>
        Public Function InsertRows(ByVal BookName As String, ByVal Fields As List(Of CLS_FieldValues), ByVal ReturnIdentity As Boolean, ByVal ConnectionString As String) As String
            ' No transaction is used. The connection string goes to CLS_MAESTRA without the
            ' Connection fallback.
            Dim oBook As CLS_BookInfo = GetBook(BookName, Nothing, ConnectionString)
            ' With Parameters set to Nothing, InsertStatement embeds values through ToLiteral. The
            ' text is returned, not executed.
            Return InsertStatement(oBook.HeaderTable, Fields, Nothing, Nothing) & If(ReturnIdentity, "; SELECT CAST(SCOPE_IDENTITY() AS INT)", "")
        End Function

        Public Function UpdateRows(ByVal BookName As String, ByVal Fields As List(Of CLS_FieldValues), ByVal Details As List(Of List(Of CLS_FieldValues)), ByVal Id As Long, ByVal ConnectionString As String) As Integer
            ' Opens and commits its own transaction through UpdateinBook.
            Return UpdateinBook(BookName, Fields, Details, Id, ConnectionString)
        End Function

        Private Sub InsertDetails(ByVal oBook As CLS_BookInfo, ByVal Id As Long, ByVal Details As List(Of List(Of CLS_FieldValues)), ByVal Transaction As CLS_SqlCommandWithTransaction)
            ' Returning before DetailTable is called lets books without a detail table insert a
            ' header alone.
            If Details Is Nothing OrElse Details.Count = 0 Then Return
            Dim sTable As String = DetailTable(oBook)
            For Each lRow As List(Of CLS_FieldValues) In Details
                ' Each row gets a fresh list starting with @Id, so every row numbers its fields
                ' from @p1.
                Dim lParameters As New List(Of SqlParameter) From {New SqlParameter("@Id", Id)}
                Transaction.ExecuteNonQuery(InsertStatement(sTable, lRow, lParameters, oBook.LinkColumn), lParameters.ToArray)
            Next
        End Sub

        ''' <summary>INSERT de los campos; con Parameters los valores van como parámetros @pN (y LinkColumn = @Id), sin él como literales.</summary>
        Private Function InsertStatement(ByVal Table As String, ByVal Fields As List(Of CLS_FieldValues), ByVal Parameters As List(Of SqlParameter), ByVal LinkColumn As String) As String
            Dim lColumns As New List(Of String)
            Dim lValues As New List(Of String)
            ' The link column comes first and is bound to @Id. A caller passing LinkColumn must
            ' already have @Id in Parameters.
            If LinkColumn IsNot Nothing Then
                lColumns.Add("[" & LinkColumn & "]")
                lValues.Add("@Id")
            End If
            ' Only Key-type fields are skipped here. Unlike UpdateinBook, a field named like the
            ' book's key column is written.
            For Each oField As CLS_FieldValues In Fields.Where(Function(f) f.FieldType <> ModEnums.FieldType.Key)
                lColumns.Add("[" & oField.FieldName & "]")
                If Parameters Is Nothing Then
                    lValues.Add(ToLiteral(oField.GetSqlValue()))
                Else
                    ' Named from the list's current Count, so the numbering continues after any
                    ' parameters already present, such as @Id.
                    Parameters.Add(New SqlParameter("@p" & Parameters.Count, oField.GetSqlValue()))
                    lValues.Add("@p" & (Parameters.Count - 1))
                End If
            Next
            Return String.Format("INSERT INTO [{0}] ({1}) VALUES ({2})", Table, String.Join(", ", lColumns), String.Join(", ", lValues))
        End Function

        Private Function ToLiteral(ByVal Value As Object) As String
            ' Checks run in order. Date must come before IFormattable because Date also implements
            ' it and would otherwise be written without quotes.
            If IsDBNull(Value) Then Return "NULL"
            ' Dates are formatted with the invariant culture in ISO form, including milliseconds,
            ' and quoted.
            If TypeOf Value Is Date Then Return "'" & CDate(Value).ToString("yyyy-MM-ddTHH:mm:ss.fff", CultureInfo.InvariantCulture) & "'"
            ' True gives 1 and False gives 0, unquoted.
            If TypeOf Value Is Boolean Then Return If(CBool(Value), "1", "0")
            ' Quotes are doubled, so it's becomes N'it''s'.
            If TypeOf Value Is String Then Return "N'" & CStr(Value).Replace("'", "''") & "'"
            ' Numbers use the invariant culture: 1234.5 stays 1234.5 even where the current
            ' culture uses a comma.
            If TypeOf Value Is IFormattable Then Return DirectCast(Value, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
            ' Any other type is written as quoted Unicode text of its ToString.
            Return "N'" & Value.ToString.Replace("'", "''") & "'"
        End Function

        Private Function GetBook(ByVal Book As Object, ByVal Transaction As CLS_SqlCommandWithTransaction, Optional ByVal ConnectionString As String = "") As CLS_BookInfo
            Dim oBook As CLS_BookInfo = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetBook(Book, Transaction)
            ' Any book that is unknown by name or Id produces an empty HeaderTable, which is
            ' turned into an exception here.
            If oBook.HeaderTable = "" Then Throw New Exception(String.Format("El libro {0} no está en el catálogo", Book))
            Return oBook
        End Function

        Private Function Connection(ByVal ConnectionString As String) As String
            ' Nothing or "" selects the system connection; any other value is used as given.
            Return If(String.IsNullOrEmpty(ConnectionString), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, ConnectionString)
        End Function

        Private Function KeyColumn(ByVal oBook As CLS_BookInfo) As String
            ' An empty PrimaryKey falls back to "Id".
            Return If(oBook.PrimaryKey = "", "Id", oBook.PrimaryKey)
        End Function

        Private Function DetailTable(ByVal oBook As CLS_BookInfo) As String
            ' Both the table and the link column are required, because detail rows are written and
            ' deleted through LinkColumn.
            If oBook.DetailTable = "" OrElse oBook.LinkColumn = "" Then Throw New Exception(String.Format("El libro {0} no tiene tabla de detalle", oBook.Name))
            Return oBook.DetailTable
        End Function
    End Module
End Namespace

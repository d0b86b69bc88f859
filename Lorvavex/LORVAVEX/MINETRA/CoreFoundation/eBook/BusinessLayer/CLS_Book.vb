Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    Public Class CLS_Book
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>Busca el libro por nombre en el catálogo; un libro desconocido da un CLS_BookInfo vacío.</summary>
        Public Function GetBook(ByVal BookName As String) As CLS_BookInfo
            Return New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetBook(BookName)
        End Function

        ''' <summary>Nombre del libro con ese Id; vacío si no está en el catálogo.</summary>
        Public Function GetBookName(ByVal BookId As Integer) As String
            Return New DataLayer.CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetBook(BookId).Name
        End Function

        ''' <summary>Id del libro con ese nombre; 0 si no está en el catálogo.</summary>
        Public Function GetId(ByVal BookName As String) As Integer
            Return GetBook(BookName).Id
        End Function

        ''' <summary>
        ''' Dice si el libro existe. Recibe la consulta SQL que lo busca (True si da algún renglón) o el nombre del libro
        ''' (True si está en el catálogo).
        ''' </summary>
        Public Function ChkifBookExists(ByVal Query As String) As Boolean
            If Not Query.TrimStart().StartsWith("SELECT ", StringComparison.OrdinalIgnoreCase) Then Return GetId(Query) > 0
            Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Query, ConnectionString).Rows.Count > 0
        End Function

        ''' <summary>Busca el libro por Id en el catálogo; un libro desconocido da un CLS_BookInfo vacío.</summary>
        Public Function GetBook(ByVal BookId As Integer) As CLS_BookInfo
            Return New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetBook(BookId)
        End Function

        ''' <summary>Id del libro con ese nombre; 0 si no está en el catálogo.</summary>
        Public Function GetBookId(ByVal BookName As String) As Integer
            Return GetId(BookName)
        End Function

        ''' <summary>
        ''' Registra el libro en el catálogo eBooks y en TAB_EST (Tab_Tipo 3, donde lo buscan las revisiones de libros) y devuelve su Id. Su tabla de encabezado lleva el nombre del libro
        ''' (con "_Det" la de detalle si IsForModule), con llave Id y liga IdEnc.
        ''' </summary>
        Public Function Save(ByVal Book As CLS_BookInfo) As Integer
            With Book
                If .HeaderTable = "" Then .HeaderTable = .Name
                .PrimaryKey = "Id"
                If .IsForModule Then .DetailTable = .HeaderTable & "_Det" : .LinkColumn = "IdEnc"
                .Id = CInt(SqlHelper.ExecuteScalar("INSERT INTO eBooks (Name, HeaderTable, DetailTable, PrimaryKey, LinkColumn, TemplateId) VALUES (@Name, @HeaderTable, @DetailTable, @PrimaryKey, @LinkColumn, @TemplateId); SELECT CAST(SCOPE_IDENTITY() AS INT)",
                                                   ConnectionString, New SqlParameter("@Name", .Name), New SqlParameter("@HeaderTable", .HeaderTable), New SqlParameter("@DetailTable", If(.DetailTable = "", DBNull.Value, CObj(.DetailTable))),
                                                   New SqlParameter("@PrimaryKey", .PrimaryKey), New SqlParameter("@LinkColumn", If(.LinkColumn = "", DBNull.Value, CObj(.LinkColumn))), New SqlParameter("@TemplateId", .TemplateId)))
                SqlHelper.ExecuteNonQuery("INSERT INTO TAB_EST (Name, Tab_Tipo) VALUES (@Name, 3)", ConnectionString, New SqlParameter("@Name", .Name))
                Return .Id
            End With
        End Function

        ''' <summary>Crea las tablas del libro con sus campos fijos y los de su plantilla (sección E encabezado, D detalle); devuelve cuántas creó.</summary>
        Public Function CreateNormalBookTables(ByVal Book As CLS_BookInfo) As Integer
            Return CreateTables(Book, CLS_Template_Fields.Load("TemplateId = @TemplateId", New SqlParameter("@TemplateId", Book.TemplateId)))
        End Function

        ''' <summary>Crea las tablas del libro registrado sólo con los campos fijos.</summary>
        Public Function CreateBookTablesOnlyFixedFields(ByVal BookId As Integer) As Boolean
            Dim oBook As CLS_BookInfo = GetBook(BookId)
            Return oBook.Id > 0 AndAlso CreateTables(oBook, New CLS_Template_Field_Collection) > 0
        End Function

        Private Function CreateTables(ByVal Book As CLS_BookInfo, ByVal Fields As CLS_Template_Field_Collection) As Integer
            Dim nTables As Integer = CreateTable(Book.HeaderTable, "[Id] INT IDENTITY(1,1) PRIMARY KEY", Fields.Where(Function(f) f.SectionType = "E"c))
            If Book.DetailTable <> "" Then nTables += CreateTable(Book.DetailTable, "[Id] INT IDENTITY(1,1) PRIMARY KEY, " & Nombre(Book.LinkColumn) & " INT NOT NULL", Fields.Where(Function(f) f.SectionType = "D"c))
            Return nTables
        End Function

        Private Function CreateTable(ByVal Table As String, ByVal FixedColumns As String, ByVal Fields As IEnumerable(Of CLS_Template_Fields)) As Integer
            Dim lColumns As New List(Of String) From {FixedColumns}
            lColumns.AddRange(Fields.Select(Function(f) Nombre(f.FieldName) & " " & TipoSql(f)))
            SqlHelper.ExecuteNonQuery(String.Format("CREATE TABLE {0} ({1})", Nombre(Table), String.Join(", ", lColumns)), ConnectionString)
            Return 1
        End Function

        Private Shared Function Nombre(ByVal Identifier As String) As String
            Return "[" & Identifier.Replace("]", "]]") & "]"
        End Function

        Private Shared Function TipoSql(ByVal Field As CLS_Template_Fields) As String
            Select Case Field.FieldType
                Case "Fecha" : Return "DATETIME NULL"
                Case "Logico" : Return "BIT NULL"
                Case "Numerico" : Return "DECIMAL(18, 6) NULL"
                Case Else : Return "NVARCHAR(" & If(Field.Length > 0, Field.Length.ToString, "MAX") & ") NULL"
            End Select
        End Function
    End Class
End Namespace

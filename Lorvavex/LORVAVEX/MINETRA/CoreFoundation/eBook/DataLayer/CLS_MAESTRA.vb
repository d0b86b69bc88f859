Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
    ''' <summary>Catálogo de libros (tabla eBooks). Un libro desconocido da nombres de tabla vacíos.</summary>
    Public Class CLS_MAESTRA
        Inherits CLS_BaseDataObject

        ''' <summary>RFC de la empresa en sesión (lo fija el programa).</summary>
        Public Shared Property sCurrentRFC As String = ""

        Public Function GetHeaderTableName(ByVal BookName As String) As String
            Return GetBook(BookName).HeaderTable
        End Function

        Public Function GetHeaderTableName(ByVal BookId As Integer) As String
            Return GetBook(BookId).HeaderTable
        End Function

        Public Function GetHeaderTableName(ByVal BookName As String, ByVal Transaction As CLS_SqlCommandWithTransaction) As String
            Return GetBook(BookName, Transaction).HeaderTable
        End Function

        ''' <summary>El libro del tipo de registro es el que lleva su nombre (p. ej. "egR_CLIENTES").</summary>
        Public Function GetHeaderTableName(ByVal RecordType As ENUM_RecordType) As String
            Return GetHeaderTableName(RecordType.ToString)
        End Function

        ''' <summary>El libro del tipo de documento es el que lleva su nombre (p. ej. "invoice").</summary>
        Public Function GetHeaderTableName(ByVal DocumentType As ModEnums.DocumentType) As String
            Return GetHeaderTableName(DocumentType.ToString)
        End Function

        Public Function GetDetailTableName(ByVal BookName As String) As String
            Return GetBook(BookName).DetailTable
        End Function

        Public Function GetDetailTableName(ByVal BookId As Integer) As String
            Return GetBook(BookId).DetailTable
        End Function

        Public Function GetTableName(ByVal BookName As String) As String
            Return GetBook(BookName).HeaderTable
        End Function

        ''' <summary>Libro por nombre (String) o por Id; uno desconocido da un CLS_BookInfo vacío.</summary>
        Public Function GetBook(ByVal Book As Object, Optional ByVal Transaction As CLS_SqlCommandWithTransaction = Nothing) As CLS_BookInfo
            Dim sQuery As String = "SELECT Id, Name, HeaderTable, DetailTable, PrimaryKey, LinkColumn, TemplateId FROM eBooks WHERE " & If(TypeOf Book Is String, "Name", "Id") & " = @Book"
            Dim oParameter As New SqlParameter("@Book", If(Book, DBNull.Value))
            Dim dt As DataTable = If(Transaction Is Nothing, SqlHelper.ExecuteDatatable(sQuery, ConnectionString, oParameter), Transaction.ExecuteDatable(sQuery, oParameter))
            If dt.Rows.Count = 0 Then Return New CLS_BookInfo
            Dim dr As DataRow = dt.Rows(0)
            Return New CLS_BookInfo With {.Id = CInt(dr("Id")), .Name = dr("Name").ToString, .HeaderTable = dr("HeaderTable").ToString, .DetailTable = dr("DetailTable").ToString,
                                          .PrimaryKey = dr("PrimaryKey").ToString, .LinkColumn = dr("LinkColumn").ToString, .TemplateId = If(IsDBNull(dr("TemplateId")), 0, CInt(dr("TemplateId")))}
        End Function

        ''' <summary>Columna llave del libro cuya tabla de encabezado es TableName; vacía si ningún libro la usa.</summary>
        Public Function GetBookIdbyTableName(ByVal TableName As String) As String
            Dim o As Object = SqlHelper.ExecuteScalar("SELECT PrimaryKey FROM eBooks WHERE HeaderTable = @TableName", ConnectionString, New SqlParameter("@TableName", TableName))
            Return If(o Is Nothing OrElse IsDBNull(o), "", o.ToString)
        End Function
    End Class
End Namespace

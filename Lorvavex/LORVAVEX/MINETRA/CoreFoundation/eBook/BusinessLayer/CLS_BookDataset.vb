Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    ''' <summary>Registros (encabezados) de un libro del catálogo que cumplen un filtro SQL.</summary>
    Public Class CLS_BookDataset
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        Public Property HeaderTable As DataTable

        ''' <summary>Filter es la condición WHERE sobre la tabla de encabezado del libro; un libro que no está en el catálogo deja HeaderTable en Nothing.</summary>
        Public Sub New(ByVal BookId As Integer, ByVal Filter As String)
            Dim oBook As CLS_BookInfo = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetBook(BookId)
            If oBook.HeaderTable = "" Then Return
            HeaderTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE {1}", oBook.HeaderTable, Filter), ConnectionString)
        End Sub

        ''' <summary>Renglones nuevos para el libro BookName: HeaderTable vacía con las columnas de su tabla de encabezado (Nothing si el libro no está en el catálogo). Title es el título con que se muestra.</summary>
        Public Sub New(ByVal BookName As String, ByVal Title As String, Optional ByVal Transaction As CLS_SqlCommandWithTransaction = Nothing, Optional ByVal ConnectionString As String = Nothing)
            If ConnectionString IsNot Nothing Then Me.ConnectionString = ConnectionString
            Me.Transaction = Transaction
            TableName = New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}.GetBook(BookName, Transaction).HeaderTable
            If TableName = "" Then Return
            Dim sQuery As String = String.Format("SELECT * FROM [{0}] WHERE 1 = 0", TableName)
            HeaderTable = If(Transaction Is Nothing, SqlHelper.ExecuteDatatable(sQuery, Me.ConnectionString), Transaction.ExecuteDatable(sQuery))
        End Sub

        Private TableName As String = ""
        Private Transaction As CLS_SqlCommandWithTransaction

        ''' <summary>Inserta en la tabla del libro los renglones agregados a HeaderTable (sólo las columnas con valor).</summary>
        Public Sub Update()
            Update(Transaction)
        End Sub

        Public Sub Update(ByVal Transaction As CLS_SqlCommandWithTransaction)
            For Each dr As DataRow In HeaderTable.Rows
                If dr.RowState <> DataRowState.Added Then Continue For
                Dim lColumns As List(Of DataColumn) = (From c As DataColumn In HeaderTable.Columns Where Not IsDBNull(dr(c))).ToList
                Dim sQuery As String = String.Format("INSERT INTO [{0}] ({1}) VALUES ({2})", TableName, String.Join(", ", lColumns.Select(Function(c) "[" & c.ColumnName & "]")),
                                                     String.Join(", ", lColumns.Select(Function(c, i) "@p" & i)))
                Dim lParameters As SqlParameter() = lColumns.Select(Function(c, i) New SqlParameter("@p" & i, dr(c))).ToArray
                If Transaction Is Nothing Then SqlHelper.ExecuteNonQuery(sQuery, ConnectionString, lParameters) Else Transaction.ExecuteNonQuery(sQuery, lParameters)
            Next
            HeaderTable.AcceptChanges()
        End Sub
    End Class
End Namespace

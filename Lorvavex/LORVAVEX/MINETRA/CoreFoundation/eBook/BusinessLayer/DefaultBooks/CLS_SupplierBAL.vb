Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
    ''' <summary>Libro de proveedores (TableTinyNameTAG).</summary>
    Public Class CLS_SupplierBAL
        ''' <summary>Libro de proveedores en que Save agrega (el que lee el programa AuditaNET).</summary>
        Public Const BookName As String = "eSupplier"
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>Los proveedores con el RFC dado; Nothing si el libro no está en el catálogo.</summary>
        Public Function FindBy(ByVal Supplier As CLS_SupplierInfo, Optional ByVal Transaction As CLS_SqlCommandWithTransaction = Nothing) As List(Of CLS_SupplierInfo)
            Dim dt As DataTable = FindRows(TableTinyNameTAG, ConnectionString, Transaction, Supplier_RFC, {Supplier.RFC})
            If dt Is Nothing Then Return Nothing
            Return (From dr As DataRow In dt.Rows Select New CLS_SupplierInfo With {.RFC = dr(Supplier_RFC).ToString}).ToList
        End Function

        ''' <summary>Agrega el proveedor al libro eSupplier.</summary>
        Public Sub Save(ByVal Supplier As CLS_SupplierInfo)
            Try
                InsertRow(BookName, ConnectionString, Supplier)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Sub
    End Class
End Namespace

Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.DefaultBooks
    Partial Public Class Client
        ''' <summary>Libro de clientes en que Save agrega (el que lee el programa AuditaNET).</summary>
        Public Const BookName As String = "eClient"
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>Los clientes con el RFC dado; Nothing si el libro de clientes no está en el catálogo.</summary>
        Public Function FindBy(ByVal Client As CLS_ClientInfo, Optional ByVal Transaction As CLS_SqlCommandWithTransaction = Nothing) As List(Of CLS_ClientInfo)
            Dim dt As DataTable = FindRows(CLS_ConstBooksCode.CodeClient, ConnectionString, Transaction, CLS_acgClientesFields.rfc, {Client.RFC})
            If dt Is Nothing Then Return Nothing
            Return (From dr As DataRow In dt.Rows Select New CLS_ClientInfo With {.RFC = dr(CLS_acgClientesFields.rfc).ToString}).ToList
        End Function

        ''' <summary>Agrega el cliente al libro eClient.</summary>
        Public Sub Save(ByVal Client As CLS_ClientInfo)
            Try
                InsertRow(BookName, ConnectionString, Client)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Sub
    End Class
End Namespace

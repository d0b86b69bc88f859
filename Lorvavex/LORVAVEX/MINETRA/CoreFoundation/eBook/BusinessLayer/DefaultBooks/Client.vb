Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
    Partial Public Class Client
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>Los clientes con el RFC dado; Nothing si el libro de clientes no está en el catálogo.</summary>
        Public Function FindBy(ByVal Client As CLS_ClientInfo, Optional ByVal Transaction As CLS_SqlCommandWithTransaction = Nothing) As List(Of CLS_ClientInfo)
            Dim dt As DataTable = FindRows(CLS_ConstBooksCode.CodeClient, ConnectionString, Transaction, CLS_acgClientesFields.rfc, {Client.RFC})
            If dt Is Nothing Then Return Nothing
            Return (From dr As DataRow In dt.Rows Select New CLS_ClientInfo With {.RFC = dr(CLS_acgClientesFields.rfc).ToString}).ToList
        End Function
    End Class
End Namespace

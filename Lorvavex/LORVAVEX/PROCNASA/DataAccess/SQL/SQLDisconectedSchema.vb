Namespace LORVAVEX.PROCNASA.DataAccess.SQL
    ''' <summary>Consultas en modo desconectado: llena un DataTable; sin cadena de conexión usa la del sistema.</summary>
    Public Class SQLDisconectedSchema
        Public Shared Function ExecuteDatatable(ByVal Query As String, Optional ByVal ConnectionString As String = "") As DataTable
            Return SqlHelper.ExecuteDatatable(Query, If(String.IsNullOrEmpty(ConnectionString), [GLOBAL].CONFIG.SystemConnectionString, ConnectionString))
        End Function
    End Class
End Namespace

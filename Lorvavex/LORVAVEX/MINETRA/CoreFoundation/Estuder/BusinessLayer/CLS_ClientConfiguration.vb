Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
    ''' <summary>Configuración del cliente (correo y proxy de red) guardada en la base de Estuder, tabla Est_ClientConfiguration.</summary>
    Public Class CLS_ClientConfiguration
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.EstuderConnectionString

        ''' <summary>La configuración guardada, o Nothing si no hay ninguna.</summary>
        Public Function GetConfig() As CLS_EstuderConfigurationInfo
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT TOP 1 * FROM Est_ClientConfiguration", ConnectionString)
            If dt.Rows.Count = 0 Then Return Nothing
            Dim dr As DataRow = dt.Rows(0)
            Return New CLS_EstuderConfigurationInfo With {
                .AdministratorEmail = dr("AdministratorEmail").ToString, .SmtpServer = dr("SmtpServer").ToString, .SmtpPort = CInt(dr("SmtpPort")),
                .SmtpLogin = dr("SmtpLogin").ToString, .SmtpPass = dr("SmtpPass").ToString, .SmtpSSL = CBool(dr("SmtpSSL")), .IsProxy = CBool(dr("IsProxy")),
                .ProxyServer = dr("ProxyServer").ToString, .ProxyLogin = dr("ProxyLogin").ToString, .ProxyPass = dr("ProxyPass").ToString}
        End Function
    End Class
End Namespace

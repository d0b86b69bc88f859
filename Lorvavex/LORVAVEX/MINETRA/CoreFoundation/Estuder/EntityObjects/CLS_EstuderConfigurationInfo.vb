Namespace LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
    ''' <summary>Configuración del cliente: correo (SMTP y administrador) y proxy de red.</summary>
    Public Class CLS_EstuderConfigurationInfo
        ''' <summary>
        ''' Filled from the first Est_ClientConfiguration row by CLS_ClientConfiguration.GetConfig.
        ''' Text columns go through ToString, SmtpPort through CInt, and SmtpSSL and IsProxy through
        ''' CBool.
        ''' </summary>
        Public Property AdministratorEmail As String = ""
        Public Property SmtpServer As String = ""
        Public Property SmtpPort As Integer
        Public Property SmtpLogin As String = ""
        Public Property SmtpPass As String = ""
        Public Property SmtpSSL As Boolean
        Public Property IsProxy As Boolean
        ''' <summary>
        ''' The three proxy values are read from the same row as IsProxy.
        ''' </summary>
        Public Property ProxyServer As String = ""
        Public Property ProxyLogin As String = ""
        Public Property ProxyPass As String = ""
    End Class
End Namespace

Imports System.Net
Imports System.Net.Mail

Namespace LORVAVEX.PROCNASA.BusinessLayer
    ''' <summary>Envío de correo por SMTP.</summary>
    Public Class CLS_Email
        ''' <summary>Envía Body seguido de Message a los destinatarios; Attachments son rutas de archivo (Nothing: ninguno).</summary>
        Public Shared Sub SendEmailMessage(ByVal Server As String, ByVal Port As Integer, ByVal Login As String, ByVal Password As String, ByVal From As String, ByVal Subject As String,
                                           ByVal Recipients As String(), ByVal Body As String, ByVal Message As String, ByVal IsHtml As Boolean, ByVal UseCredentials As Boolean,
                                           ByVal Attachments As String(), ByVal EnableSsl As Boolean)
            ' Body and Message are joined by a break that suits the format: Body "Hola" and
            ' Message "Adjunto" give "Hola<br/>Adjunto" when IsHtml, or "Hola" and "Adjunto" on
            ' separate lines as plain text.
            Using oMail As New MailMessage With {.From = New MailAddress(From), .Subject = Subject, .Body = Body & If(IsHtml, "<br/>", vbCrLf) & Message, .IsBodyHtml = IsHtml}
                ' Each address is added on its own; with an empty Recipients array the mail has no
                ' recipient and SmtpClient.Send throws.
                For Each sRecipient As String In Recipients
                    oMail.To.Add(sRecipient)
                Next
                ' If() turns Nothing into an empty array so that no attachments is allowed; each
                ' path is opened as its Attachment is created, so a missing file fails here,
                ' before anything is sent.
                For Each sFile As String In If(Attachments, New String() {})
                    oMail.Attachments.Add(New Attachment(sFile))
                Next
                ' Disposing the client and then the message at the end of the Using blocks also
                ' releases the attachment files.
                Using oSmtp As New SmtpClient(Server, Port) With {.EnableSsl = EnableSsl}
                    ' Without UseCredentials, Login and Password are ignored and no credentials
                    ' are set on the client.
                    If UseCredentials Then oSmtp.Credentials = New NetworkCredential(Login, Password)
                    oSmtp.Send(oMail)
                End Using
            End Using
        End Sub
    End Class
End Namespace

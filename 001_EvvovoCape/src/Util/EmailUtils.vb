' Sends mail through the SMTP host named in settings. The text overloads build a message from the
' no-reply address in settings and pass it to the MailMessage overload. That overload creates and
' disposes one SmtpClient for each message.
Imports System.Net.Mail
Imports Evvovo.Cape.Environment
Namespace Util
Public NotInheritable Class EmailUtils
    Private Sub New()
        MyBase.New()
    End Sub

    Public Shared ReadOnly Property NoReplyAddress() As String
        Get
            Return My.Settings.MailNoReplyAddress
        End Get
    End Property

    Public Shared Sub SendEmail(ByVal message As MailMessage)
        ' The caller keeps ownership of the message, which is not disposed here.
        Using client As SmtpClient = New SmtpClient(My.Settings.MailHost)
            client.Send(message)
        End Using
    End Sub

    Public Shared Sub SendEmail(ByVal toAddresses As String, ByVal subject As String, ByVal body As String, ByVal isHtml As Boolean)
        SendEmail(My.Settings.MailNoReplyTitle, toAddresses, subject, body, isHtml)
    End Sub

    Public Shared Sub SendEmail(ByVal fromTitle As String, ByVal toAddresses As String, ByVal subject As String, ByVal body As String, ByVal isHtml As Boolean)
        Using message As MailMessage = New MailMessage
            message.From = New MailAddress(NoReplyAddress, fromTitle)
            ' Adding a string to the To collection accepts several addresses separated by commas.
            ' A malformed address throws FormatException before anything is sent.
            message.[To].Add(toAddresses)
            message.Subject = subject
            message.Body = body
            message.IsBodyHtml = isHtml
            SendEmail(message)
        End Using
    End Sub


End Class
End Namespace

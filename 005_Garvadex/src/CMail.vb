Imports System.Configuration
Imports System.Net.Mail

''' <summary>
''' Sends one mail from appSettings "adminemail" through the SMTP server of appSettings
''' "smtpserver". A failed send throws to the caller.
''' </summary>
Public Class CMail
    Public Sub Send(ByVal toAddress As String, ByVal subject As String, ByVal body As String, ByVal isHtml As Boolean)
        Dim newEmail As New MailMessage(ConfigurationManager.AppSettings("adminemail"), toAddress)
        newEmail.Subject = subject
        newEmail.IsBodyHtml = isHtml
        newEmail.Body = body
        Dim client As New SmtpClient(ConfigurationManager.AppSettings("smtpserver"))
        client.Send(newEmail)
    End Sub
End Class

Imports System.Configuration
Imports System.Net.Mail

Namespace Core
    ''' <summary>
    ''' Mails an exception's details to appSettings "adminemail". It is called from error handlers,
    ''' so a failed send is dropped.
    ''' </summary>
    Public Class ErrorMessageReporter
        Public Shared Sub ReportError(ByVal smtpServer As String, ByVal ex As Exception)
            Try
                Dim admin As String = ConfigurationManager.AppSettings("adminemail")
                Dim newEmail As New MailMessage(admin, admin)
                newEmail.Subject = "Erreur : " & ex.Message
                newEmail.Body = ex.ToString
                Dim client As New SmtpClient(smtpServer)
                client.Send(newEmail)
            Catch sendError As Exception
            End Try
        End Sub
    End Class
End Namespace

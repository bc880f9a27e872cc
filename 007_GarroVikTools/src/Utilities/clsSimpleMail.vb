Imports System.Net.Mail

Namespace Utilities

''' <summary>
''' Plain SMTP sending for clsMailLogger's background thread.
''' </summary>
Public Class clsSimpleMail

    Public Class SMTPMailMessage
        Public Property From As String = ""
        Public Property [To] As String = ""
        Public Property Subject As String = ""
        Public Property Body As String = ""
        ''' <summary>File attached to the mail; "" for none.</summary>
        Public Property AttachmentPath As String = ""
    End Class

    ''' <summary>
    ''' Sends to Server on the SMTP port 25; AuthUser/AuthPassword log in when AuthUser is set.
    ''' </summary>
    Public Class SMTPClient
        Public Property Server As String = ""
        Public Property AuthUser As String = ""
        Public Property AuthPassword As String = ""

        Public Sub sendMail(ByVal oMessage As SMTPMailMessage)
            Using msg As New MailMessage(oMessage.From, oMessage.To, oMessage.Subject, oMessage.Body)
                If oMessage.AttachmentPath <> "" Then msg.Attachments.Add(New Attachment(oMessage.AttachmentPath))
                Dim client As New Net.Mail.SmtpClient(Server, 25)
                If AuthUser <> "" Then client.Credentials = New Net.NetworkCredential(AuthUser, AuthPassword)
                client.Send(msg)
            End Using
        End Sub
    End Class

End Class

End Namespace

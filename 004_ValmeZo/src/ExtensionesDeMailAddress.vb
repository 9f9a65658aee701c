' Sends plain-text mail to a single address via the Amazon SES helper, with a variant that skips
' sending under testing and swallows errors.
Imports Sydadex.Sql
Imports System.Net.Mail
Imports System.Runtime.CompilerServices

Public Module ExtensionesDeMailAddress

    <Extension()> Public Sub SendMail(ByVal address As MailAddress, ByVal subject As String, body As String)
        ' The message holds only subject, body and one recipient.
        Dim msg As New MailMessage With {.Subject = subject, .Body = body}
        msg.To.Add(address)
        Statics.AwsAmazon.SendSesMail(msg)
    End Sub

    <Extension()> Public Sub TrySendMail(ByVal address As MailAddress, ByVal subject As String, body As String)
        Try
            ' Under testing nothing is sent; any failure is discarded, so callers get no signal
            ' that the mail was not delivered.
            If Not CurrentDomain.IsTesting Then
                SendMail(address, subject, body)
            End If
        Catch ex As Exception
        End Try
    End Sub

End Module

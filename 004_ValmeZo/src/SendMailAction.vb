' Builds and sends a plain-text email when Enabled is absent or evaluates to true. The subject,
' body, recipients and attachments are resolved against the engine. The message goes through the
' engine mail account's SMTP client when that account is valid, and otherwise through the Amazon
' SES helper. While testing, nothing is sent. SMTP failures are rethrown as CronoException. The
' built message is kept in SentMessage once the send step finishes, and is disposed otherwise.
Imports System.IO
Imports System.Net.Mail
Imports Crono.Sql


<SDL("SEND MAIL")>
<Category("Correo electrónico")>
Public Class SendMailAction
    Inherits EngineAction

    Public Property Enabled As IExpression(Of Boolean)
    Public Property Subject As IExpression(Of String)
    Public Property ToAddresses As IEnumerable(Of String)
    Public Property CcAddreses As IEnumerable(Of String)
    Public Property BccAddreses As IEnumerable(Of String)
    Public Property Content As IExpression(Of String)
    Public Property Attachments As IEnumerable(Of FileInfo)

    <NoSerialize>
    Public Property SentMessage As MailMessage

    Public Overrides Sub Invoke(engine As EngineContext)
        ' A missing Enabled expression means the mail is sent.
        If Enabled Is Nothing OrElse Enabled.Evaluate(engine) Then
            Dim smtpConfig = engine?.MailAccount
            Dim fromAddress = smtpConfig?.FromMailAdress(engine)
            Dim mensaje As MailMessage = MailMessage(engine, fromAddress)
            Try
                ' In testing the message is not sent but is still stored in SentMessage.
                If CurrentDomain.IsTesting Then
                    Logger.WriteLine(Language.Literals.EmailNotSendedParenthesesBecauseIsTesting)
                Else
                    If smtpConfig IsNot Nothing AndAlso smtpConfig.IsValid Then
                        smtpConfig.SmtpClient.Send(mensaje)
                        Logger.WriteLine(Language.Literals.EmailSended)
                    Else
                        Statics.AwsAmazon.SendSesMail(mensaje)
                        Logger.WriteLine(Language.Literals.EmailSended)
                    End If
                End If
                SentMessage = mensaje
            Catch ex As SmtpException
                ' Prefers the inner exception, which usually carries the more specific cause than
                ' the SmtpException wrapper.
                Dim inner = If(ex.InnerException, ex)
                Throw New CronoException(String.Format(Language.Literals.ErrorWhileSendingEmailParameterBetweenParentheses_, inner.Message), inner, False)
            Finally
                ' Any message not stored in SentMessage is disposed here, including after a
                ' non-SMTP exception, which releases the attachment streams. A stored message is
                ' left undisposed so callers can still read it.
                If SentMessage IsNot mensaje Then mensaje.Dispose()
            End Try
        End If
    End Sub

    ' Prepara el mensaje a enviar
    Private Function MailMessage(engine As EngineContext, fromAddress As MailAddress) As MailMessage
        Dim mensaje As New MailMessage
        ' Subject is evaluated without a null check, so it must be set. A missing Content simply
        ' gives an empty body.
        mensaje.Subject = Subject.Evaluate(engine)
        mensaje.IsBodyHtml = False
        mensaje.Body = Content?.Evaluate(engine)
        For Each file In Attachments.EmptyIfNull
            mensaje.Attachments.Add(New Attachment(file.FullName))
        Next
        ' Each address string is converted with ToMailAddress, and lists that are not set are
        ' skipped.
        If ToAddresses IsNot Nothing Then ToAddresses.ToList.ForEach(Sub(s) mensaje.To.Add(s.ToMailAddress))
        If CcAddreses IsNot Nothing Then CcAddreses.ToList.ForEach(Sub(s) mensaje.CC.Add(s.ToMailAddress))
        If BccAddreses IsNot Nothing Then BccAddreses.ToList.ForEach(Sub(s) mensaje.Bcc.Add(s.ToMailAddress))
        If fromAddress IsNot Nothing Then mensaje.From = fromAddress
        Return mensaje
    End Function

    Public Overrides Function ToString() As String
        Return Language.Literals.SendMail
    End Function

End Class

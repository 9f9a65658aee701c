' Stand-in for Amazon.SimpleEmail.AmazonSimpleEmailServiceClient (AWSSDK.SimpleEmail): SendEmail through System.Net.Mail or the SES query API.
Imports System.Net
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Threading
Imports Amazon.SimpleEmail.Model

Namespace Amazon.SimpleEmail

    Public Class AmazonSimpleEmailServiceConfig
        ''' <summary>
        ''' Where the mail goes: "smtp://host:port" (or smtps://) for an SMTP server, "http(s)://..."
        ''' for an SES query API; Nothing for the region's SES SMTP interface.
        ''' </summary>
        Public Property ServiceURL As String
        Public Property RegionEndpoint As RegionEndpoint = RegionEndpoint.USEast1
    End Class

    ''' <summary>
    ''' Sends mail as SES does. Without a ServiceURL in the config, the endpoint is read like the
    ''' AWS SDK reads it, from the environment variables AWS_ENDPOINT_URL_SES or AWS_ENDPOINT_URL.
    ''' </summary>
    Public Class AmazonSimpleEmailServiceClient
        Implements IDisposable

        Private ReadOnly AccessKey As String
        Private ReadOnly SecretKey As String
        Private ReadOnly Config As AmazonSimpleEmailServiceConfig

        Public Sub New(awsAccessKeyId As String, awsSecretAccessKey As String, region As RegionEndpoint)
            Me.New(awsAccessKeyId, awsSecretAccessKey, New AmazonSimpleEmailServiceConfig With {.RegionEndpoint = region})
        End Sub

        Public Sub New(awsAccessKeyId As String, awsSecretAccessKey As String, config As AmazonSimpleEmailServiceConfig)
            AccessKey = awsAccessKeyId
            SecretKey = awsSecretAccessKey
            Me.Config = config
        End Sub

        Private ReadOnly Property Endpoint As Uri
            Get
                Dim url = Config.ServiceURL
                If String.IsNullOrWhiteSpace(url) Then url = Environment.GetEnvironmentVariable("AWS_ENDPOINT_URL_SES")
                If String.IsNullOrWhiteSpace(url) Then url = Environment.GetEnvironmentVariable("AWS_ENDPOINT_URL")
                If String.IsNullOrWhiteSpace(url) Then Return Nothing
                Return New Uri(url)
            End Get
        End Property

        Public Function SendEmailAsync(request As SendEmailRequest, Optional cancellationToken As CancellationToken = Nothing) As Task(Of SendEmailResponse)
            Dim target = Endpoint
            If target IsNot Nothing AndAlso (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps) Then
                Return SendThroughQueryApiAsync(target, request, cancellationToken)
            End If
            ' Without an http(s) endpoint the stub sends through SMTP, and the token only stops
            ' the task before it starts. The AWS SDK always calls the SES API over HTTPS and
            ' passes the token to that request.
            Return Task.Run(Function() SendThroughSmtp(target, request), cancellationToken)
        End Function

        ''' <summary>
        ''' The SMTP server of the endpoint, or the region's SES SMTP interface with the SMTP
        ''' password SES derives from the secret key.
        ''' </summary>
        Private Function SendThroughSmtp(target As Uri, request As SendEmailRequest) As SendEmailResponse
            Using message = ToMailMessage(request)
                Dim client As SmtpClient
                If target Is Nothing Then
                    client = New SmtpClient($"email-smtp.{Config.RegionEndpoint.SystemName}.amazonaws.com", 587) With {
                        .EnableSsl = True,
                        .Credentials = New NetworkCredential(AccessKey, SmtpPassword(SecretKey, Config.RegionEndpoint.SystemName))}
                Else
                    client = New SmtpClient(target.Host, If(target.Port > 0, target.Port, 25)) With {.EnableSsl = target.Scheme = "smtps"}
                    If Not String.IsNullOrEmpty(AccessKey) AndAlso Not String.IsNullOrEmpty(target.UserInfo) Then client.Credentials = New NetworkCredential(AccessKey, SecretKey)
                End If
                Using client
                    client.Send(message)
                End Using
                ' The message id here is a new random Guid and the status is always OK, unlike the
                ' SDK, whose id comes from the SES response.
                Return New SendEmailResponse With {.MessageId = Guid.NewGuid.ToString, .HttpStatusCode = HttpStatusCode.OK}
            End Using
        End Function

        Private Shared Function ToMailMessage(request As SendEmailRequest) As MailMessage
            ' When a request has both an HTML and a text body, only the HTML one is sent. SES
            ' sends both as alternatives.
            Dim message As New MailMessage With {
                .From = New MailAddress(request.Source),
                .Subject = request.Message?.Subject?.Data,
                .Body = If(request.Message?.Body?.Html?.Data, request.Message?.Body?.Text?.Data),
                .IsBodyHtml = request.Message?.Body?.Html IsNot Nothing}
            For Each a In If(request.Destination?.ToAddresses, New List(Of String))
                message.To.Add(a)
            Next
            For Each a In If(request.Destination?.CcAddresses, New List(Of String))
                message.CC.Add(a)
            Next
            For Each a In If(request.Destination?.BccAddresses, New List(Of String))
                message.Bcc.Add(a)
            Next
            For Each a In If(request.ReplyToAddresses, New List(Of String))
                message.ReplyToList.Add(a)
            Next
            Return message
        End Function

        ''' <summary>
        ''' The SES SMTP password of a secret access key (signature version 4 of "SendRawEmail").
        ''' </summary>
        Private Shared Function SmtpPassword(secretKey As String, region As String) As String
            Dim sign = Function(key As Byte(), value As String) HMACSHA256.HashData(key, System.Text.Encoding.UTF8.GetBytes(value))
            Dim signature = Text.Encoding.UTF8.GetBytes("AWS4" & secretKey)
            For Each part In {"11111111", region, "ses", "aws4_request", "SendRawEmail"}
                signature = sign(signature, part)
            Next
            Return Convert.ToBase64String({CByte(4)}.Concat(signature).ToArray)
        End Function

        ''' <summary>
        ''' Posts the SendEmail action of the SES query API (version 2010-12-01) to the endpoint.
        ''' </summary>
        Private Async Function SendThroughQueryApiAsync(target As Uri, request As SendEmailRequest, cancellationToken As CancellationToken) As Task(Of SendEmailResponse)
            Dim form As New List(Of KeyValuePair(Of String, String)) From {
                New KeyValuePair(Of String, String)("Action", "SendEmail"),
                New KeyValuePair(Of String, String)("Version", "2010-12-01"),
                New KeyValuePair(Of String, String)("Source", request.Source)}
            Dim addList = Sub(name As String, values As List(Of String))
                              If values Is Nothing Then Return
                              For i = 0 To values.Count - 1
                                  form.Add(New KeyValuePair(Of String, String)($"{name}.member.{i + 1}", values(i)))
                              Next
                          End Sub
            addList("Destination.ToAddresses", request.Destination?.ToAddresses)
            addList("Destination.CcAddresses", request.Destination?.CcAddresses)
            addList("Destination.BccAddresses", request.Destination?.BccAddresses)
            addList("ReplyToAddresses", request.ReplyToAddresses)
            If request.Message?.Subject?.Data IsNot Nothing Then form.Add(New KeyValuePair(Of String, String)("Message.Subject.Data", request.Message.Subject.Data))
            If request.Message?.Body?.Text?.Data IsNot Nothing Then form.Add(New KeyValuePair(Of String, String)("Message.Body.Text.Data", request.Message.Body.Text.Data))
            If request.Message?.Body?.Html?.Data IsNot Nothing Then form.Add(New KeyValuePair(Of String, String)("Message.Body.Html.Data", request.Message.Body.Html.Data))
            Using http As New Net.Http.HttpClient, content As New Net.Http.FormUrlEncodedContent(form)
                Dim scope = $"{Date.UtcNow:yyyyMMdd}/{Config.RegionEndpoint.SystemName}/ses/aws4_request"
                ' The header carries only the credential scope, with no signed headers and no
                ' signature. The SDK signs every request with Signature Version 4.
                http.DefaultRequestHeaders.TryAddWithoutValidation("Authorization", $"AWS4-HMAC-SHA256 Credential={AccessKey}/{scope}")
                Dim response = Await http.PostAsync(target, content, cancellationToken)
                Dim text = Await response.Content.ReadAsStringAsync(cancellationToken)
                If Not response.IsSuccessStatusCode Then Throw New AmazonSimpleEmailServiceException($"SES {CInt(response.StatusCode)}: {text}", response.StatusCode)
                Dim id = Xml.Linq.XDocument.Parse(text).Descendants().FirstOrDefault(Function(e) e.Name.LocalName = "MessageId")?.Value
                Return New SendEmailResponse With {.MessageId = id, .HttpStatusCode = response.StatusCode}
            End Using
        End Function

        ''' <summary>
        ''' Dispose does nothing in this stub. The SDK client releases its HTTP resources.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class AmazonSimpleEmailServiceException
        Inherits Exception

        Public ReadOnly Property StatusCode As HttpStatusCode

        Public Sub New(message As String, statusCode As HttpStatusCode)
            MyBase.New(message)
            Me.StatusCode = statusCode
        End Sub
    End Class

End Namespace

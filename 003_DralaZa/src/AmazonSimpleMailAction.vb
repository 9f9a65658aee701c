' Sends a MailMessage as a plain-text email through Amazon SES, building an SES SendEmailRequest
' by hand. Invoke takes the message body and appends a notice naming any attachments, because the
' request carries only a text body and never the files themselves. The visible sender mailbox
' comes from FromMail, which is derived from the machine name. The message's From, or a configured
' default when From is Nothing, supplies only the display name and the reply-to address. Key is
' filled in the constructor and read when Invoke runs, so a caller can replace it between the two.
Imports System.Net.Mail
Imports System.Text
Imports System.Threading
Imports Amazon
Imports Amazon.SimpleEmail
Imports Amazon.SimpleEmail.Model

Imports ValmeZo
Imports ValmeZo.Config
Imports Sydadex.Sql

Public Class AmazonSimpleMailAction
    Inherits EngineAction

    Private Const SesAccessKey = "SES_ACCESS_KEY_PLACEHOLDER"
    Private Const SesSecretKey = "SES_SECRET_KEY_PLACEHOLDER"
    Private Const Subdomain = "notify.example"

    Public Sub New()
        ' The constant keys are only a starting value. Invoke reads Key when it sends, so any Key
        ' assigned after construction is the one the client uses.
        Me.Key = New AmazonKey With {.AccessKey = SesAccessKey, .SecretKey = SesSecretKey}
    End Sub

    Private _Key As AmazonKey
    Public Property Key As AmazonKey
        Get
            Return _Key
        End Get
        Set(value As AmazonKey)
            _Key = value
        End Set
    End Property

    Private _Message As MailMessage
    Public Property Message As MailMessage
        Get
            Return _Message
        End Get
        Set(value As MailMessage)
            _Message = value
        End Set
    End Property

    Public Overrides Sub Invoke(engine As EngineContext)
        ' From falls back to the configured default when it is Nothing. Only its DisplayName, used
        ' for Source, and its Address, used for reply-to, are read below.
        Dim from = Me.Message.From.IfIsNull(Me.DefaultFromAddress)

        Dim strBody As New StringBuilder()
        strBody.AppendLine(Me.Message.Body)
        ' AttachmentWarning returns Nothing when there are no attachments. The body is then just
        ' the message body followed by a line break.
        If Me.AttachmentWarning IsNot Nothing Then strBody.AppendLine(Me.AttachmentWarning)
        ' The client always targets the EU West 1 region.
        ' The same service URL as the S3 client when one is set (a region's endpoint and a ServiceURL exclude each other).
        Dim config As New AmazonSimpleEmailServiceConfig With {.RegionEndpoint = RegionEndpoint.EUWest1}
        If RemoteServicesSettings.AmazonServiceUrl IsNot Nothing Then config.ServiceURL = RemoteServicesSettings.AmazonServiceUrl
        Using client As New AmazonSimpleEmailServiceClient(Me.Key.AccessKey, Me.Key.SecretKey, config)
            ' Source pairs the machine-based FromMail address with the From display name, so
            ' replies go to the ReplyTo address instead. NullIfEmpty turns empty recipient lists
            ' into Nothing, which leaves them out of the request, and SkipNulls drops a null From
            ' address.
            Dim request As New SendEmailRequest With {
                .Source = New MailAddress(Me.FromMail, from.DisplayName).ToString,
                .Destination = New Destination With {
                    .ToAddresses = Me.Message.To.EmptyIfNull.Select(Function(m) m.Address).ToList.NullIfEmpty,
                    .BccAddresses = Me.Message.Bcc.EmptyIfNull.Select(Function(m) m.Address).ToList.NullIfEmpty,
                    .CcAddresses = Me.Message.CC.EmptyIfNull.Select(Function(m) m.Address).ToList.NullIfEmpty
                 },
                .ReplyToAddresses = {from.Address}.SkipNulls.ToList.NullIfEmpty,
                .Message = New Amazon.SimpleEmail.Model.Message With {
                    .Subject = New Content With {
                        .Data = Me.Message.Subject
                    },
                    .Body = New Body With {
                        .Text = New Content With {
                            .Data = strBody.ToString()
                        }
                    }
                }
            }
            ' The call blocks on the async send through Result, so a send failure surfaces here as
            ' an AggregateException. The response itself is not used.
            Dim response = client.SendEmailAsync(request, New CancellationToken).Result
        End Using
    End Sub


    ''' <summary>
    ''' Builds a footer framed by dashed lines. For one attachment "a.pdf" it uses the singular
    ''' literal followed by the name. For two, "a.pdf" and "b.csv", it uses the plural literal
    ''' followed by both names joined by JoinComma. It is re-evaluated on every read.
    ''' </summary>
    Private ReadOnly Property AttachmentWarning As String
        Get
            Dim files = Me.Message.Attachments.EmptyIfNull.Select(Function(fi) fi.Name).ToList
            If files.Count = 0 Then Return Nothing
            Dim str As New StringBuilder
            str.AppendLine()
            str.AppendLine("---------")
            If files.Count = 1 Then
                str.AppendLine($"{Language.Literals.AttachmentNotIncluded}: {files.Single}")
            Else
                str.AppendLine($"{Language.Literals.AttachmentsNotIncluded}: {files.JoinComma}")
            End If
            str.AppendLine(Language.Literals.SetUpAMailServerToSendAttachments)
            str.AppendLine("---------")
            Return str.ToString
        End Get
    End Property

    ''' <summary>
    ''' Passes Nothing as the address, so the fixed default mailbox is used with the given display
    ''' name.
    ''' </summary>
    Public Shared Function DefaultFromAddress(displayName As String) As MailAddress
        Return DefaultFromAddress(Nothing, displayName)
    End Function

    Public Shared Function DefaultFromAddress(address As String, displayName As String) As MailAddress
        ' A null or empty address or display name is replaced by a fixed default, so the result
        ' always has both parts. MailAddress still throws if the chosen address is malformed.
        Dim mailAddress = address.NullIfEmpty.IfIsNull("no-replay@notify.example")
        Dim mailDisplayName = displayName.NullIfEmpty.IfIsNull("Sydadex")
        Return New MailAddress(mailAddress, mailDisplayName)
    End Function

    Public Function DefaultFromAddress() As MailAddress
        ' When no mail account is configured, both ?. reads yield Nothing and the fixed defaults
        ' are used.
        Dim account = Config.Common.Environment.MailAccount
        Return DefaultFromAddress(account?.FromAddress, account?.DisplayName)
    End Function

    Public Function FromMail() As String
        ' Lowercased and with spaces turned into underscores. For example, if RemoveNotNormalChars
        ' leaves "Build Server", the result is "build_server" followed by @ and Subdomain.
        Dim acount = Device.ComputerName.RemoveNotNormalChars.Replace(" ", "_").ToLower
        Return $"{acount}@{Subdomain}"
    End Function

End Class

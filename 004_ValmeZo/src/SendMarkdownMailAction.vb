Imports System.IO
Imports System.Net.Mail
Imports System.Text.RegularExpressions

''' <summary>
''' Sends a markdown file as an HTML mail. The file's YAML header gives the mail fields (Subject,
''' From, To, Cc, Bcc: addresses separated by commas or semicolons) and the rest is the body,
''' converted to HTML; images and links relative to the file resolve to its folder.
''' </summary>
<Sql.SDL("SEND MARKDOWN MAIL")>
<Sql.CategoryAttribute("Correo electrónico")>
Public Class SendMarkdownMailAction
    Inherits EngineAction

    Public Property File As FileInfo

    <NoSerialize>
    Public Property SentMessage As MailMessage

    Public Sub New()
    End Sub

    Public Sub New(file As FileInfo)
        Me.File = file
    End Sub

    Public Overrides Sub Invoke(engine As EngineContext)
        Dim smtpConfig = engine?.MailAccount
        Dim mensaje = MailMessage(If(smtpConfig?.FromMailAdress(engine), Nothing))
        If CurrentDomain.IsTesting Then
            Logger.WriteLine(Language.Literals.EmailNotSendedParenthesesBecauseIsTesting)
        ElseIf smtpConfig IsNot Nothing AndAlso smtpConfig.IsValid Then
            smtpConfig.SmtpClient.Send(mensaje)
            Logger.WriteLine(Language.Literals.EmailSended)
        Else
            Statics.AwsAmazon.SendSesMail(mensaje)
            Logger.WriteLine(Language.Literals.EmailSended)
        End If
        SentMessage = mensaje
    End Sub

    ''' <summary>
    ''' The message the file describes; the header's From, when given, wins over the account's.
    ''' </summary>
    Public Function MailMessage(defaultFrom As MailAddress) As MailMessage
        Dim text = IO.File.ReadAllText(File.FullName)
        Dim header = text.YamlHeader.YamlHeaderToYamlDictionary
        Dim body = text.RemoveYamlHeader
        Dim mensaje As New MailMessage With {
            .Subject = Field(header, "Subject"),
            .IsBodyHtml = True,
            .Body = Statics.MarkdownConverter.MarkDownTransform(body, AddressOf ResolveUri)
        }
        Dim from = Field(header, "From")
        ' Without a From in the header or the account, the mail service's own sender is used, as for SEND MAIL.
        Dim sender = If(from.IsNullOrEmptyOrSpaces, defaultFrom, ParseAddress(from))
        If sender IsNot Nothing Then mensaje.From = sender
        Addresses(Field(header, "To")).ForEach(Sub(a) mensaje.To.Add(a))
        Addresses(Field(header, "Cc")).ForEach(Sub(a) mensaje.CC.Add(a))
        Addresses(Field(header, "Bcc")).ForEach(Sub(a) mensaje.Bcc.Add(a))
        Return mensaje
    End Function

    Private Shared Function Field(header As StringDictionary(Of String), key As String) As String
        Dim value As String = Nothing
        If header IsNot Nothing AndAlso header.TryGetValue(key, value) Then Return value
        Return Nothing
    End Function

    Private Shared Function Addresses(list As String) As List(Of MailAddress)
        If list.IsNullOrEmptyOrSpaces Then Return New List(Of MailAddress)
        Return list.Split({","c, ";"c}, StringSplitOptions.RemoveEmptyEntries).
            Where(Function(s) Not s.IsNullOrEmptyOrSpaces).Select(Function(s) ParseAddress(s)).ToList
    End Function

    ''' <summary>
    ''' "Name" address, Name &lt;address&gt; or a bare address.
    ''' </summary>
    Private Shared Function ParseAddress(text As String) As MailAddress
        Dim m = Regex.Match(text.Trim, "^(?:""(?<n>[^""]*)""|(?<n>[^<]*?))\s*<?(?<a>[^<>\s""]+@[^<>\s""]+)>?$")
        If m.Success Then Return m.Groups("a").Value.ToMailAddress(m.Groups("n").Value.Trim)
        Return text.Trim.ToMailAddress
    End Function

    Private Function ResolveUri(uri As String) As String
        If uri.IsNullOrEmptyOrSpaces OrElse System.Uri.IsWellFormedUriString(uri, UriKind.Absolute) OrElse uri.StartsWith("#") Then Return uri
        Return New Uri(Path.Combine(File.DirectoryName, uri)).AbsoluteUri
    End Function

    Public Overrides Function ToString() As String
        Return $"{Language.Literals.SendMail}: {File?.Name}"
    End Function

End Class

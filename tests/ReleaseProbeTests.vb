Imports System.IO
Imports System.Net.Mail
Imports DralaZa
Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' Release actions tried as a user runs them: a mail whose sender name needs quoting.
''' </summary>
<Collection("Release services")>
Public Class ReleaseProbeTests
    Implements IClassFixture(Of ReleaseServices)

    Private ReadOnly Services As ReleaseServices

    Public Sub New(services As ReleaseServices)
        Me.Services = services
    End Sub

    <Fact>
    Public Sub SesMailIsSentWithACommaInTheSendersName()
        Assert.NotNull(Services.AwsUrl) ' starts moto_server on first use
        Services.Ses("Action", "VerifyDomainIdentity", "Domain", "notify.example")
        Dim message As New MailMessage With {.From = New MailAddress("release@notify.example", "Acme, Inc."), .Subject = "Release 1.4", .Body = "Done"}
        message.To.Add("team@example.com")
        Dim mail As New AmazonSimpleMailAction With {.Key = Services.Key, .Message = message}

        Call New EngineContext With {.AmazonKey = Services.Key}.Execute(mail)
        Assert.Null(mail.Exception)
    End Sub

End Class

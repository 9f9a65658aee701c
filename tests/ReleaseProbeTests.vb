Imports System.IO
Imports System.Net.Mail
Imports DralaZa
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports Git = LibGit2Sharp

''' <summary>
''' Release actions tried as a user runs them: a mail whose sender name needs quoting, a git tag
''' pushed from a repository without an origin, and a release project's tag step in a folder outside git.
''' </summary>
<Collection("Release services")>
Public Class ReleaseProbeTests
    Implements IClassFixture(Of ReleaseServices)

    ''' <summary>
    ''' This class and ReleaseJobsTests share the collection Release services, so xUnit runs them
    ''' one after another and their fixtures never set the same environment variables at the same
    ''' time.
    ''' </summary>
    Private ReadOnly Services As ReleaseServices

    Public Sub New(services As ReleaseServices)
        Me.Services = services
    End Sub

    <Fact>
    Public Sub SesMailIsSentWithACommaInTheSendersName()
        Assert.NotNull(Services.AwsUrl) ' starts moto_server on first use
        Services.Ses("Action", "VerifyDomainIdentity", "Domain", "notify.example")
        ' A display name containing a comma has to be quoted in the From header; the test passes
        ' when the send records no failure.
        Dim message As New MailMessage With {.From = New MailAddress("release@notify.example", "Acme, Inc."), .Subject = "Release 1.4", .Body = "Done"}
        message.To.Add("team@example.com")
        Dim mail As New AmazonSimpleMailAction With {.Key = Services.Key, .Message = message}

        Call New EngineContext With {.AmazonKey = Services.Key}.Execute(mail)
        ' The action keeps a failure in Exception rather than leaving Execute with it, so Nothing
        ' here means the mail went out.
        Assert.Null(mail.Exception)
    End Sub

    <Fact>
    Public Sub GitTagWithoutOriginSaysTheRemoteIsMissing()
        ' A fresh repository with one commit and no remote at all.
        Dim folder = Directory.CreateTempSubdirectory("tag-no-origin")
        Using repo As New Git.Repository(Git.Repository.Init(folder.FullName))
            File.WriteAllText(Path.Combine(folder.FullName, "version.txt"), "1.4.0")
            Git.Commands.Stage(repo, "*")
            Dim who As New Git.Signature("release", "release@example.com", DateTimeOffset.Now)
            repo.Commit("first", who, who, New Git.CommitOptions)
        End Using

        ' Pushing the tag needs origin; its absence has to surface as a SydadexException whose
        ' message is the BranchNotFound literal filled with "origin".
        Dim ex = Assert.Throws(Of SydadexException)(Sub() folder.ApplyAndPushGitTag("v1.4.0", New GitHubToken))
        Assert.Equal(String.Format(Literals.BranchNotFoundColonParameter, "origin"), ex.Message)
        folder.Delete(True)
    End Sub

    <Fact>
    Public Sub ReleaseTagStepOutsideARepositorySaysItIsNotOne()
        ' The folder holds a project file and a company configuration but no git repository.
        Dim folder = Directory.CreateTempSubdirectory("tag-no-repo")
        Dim project As New FileInfo(Path.Combine(folder.FullName, "Tool.csproj"))
        File.WriteAllText(project.FullName, "<Project Sdk=""Microsoft.NET.Sdk"">" &
                          "<PropertyGroup><TargetFramework>net10.0</TargetFramework></PropertyGroup></Project>")
        Dim company As New FileInfo(Path.Combine(folder.FullName, "company.sdl"))
        ' The company configuration is written in its SDL form, with this folder as the build
        ' folder.
        File.WriteAllText(company.FullName, New CompanyDeployConfiguration With {.BucketName = "acme", .BuildDirectory = folder}.SydadexSerialize)
        Dim release As New ReleaseProjectAction With {.ReleaseMode = ReleaseMode.SydadexPackage, .ProjectFile = project, .CompanyConfiguration = company,
                                                      .Version = New Version(1, 4, 0)}
        ' Single also checks that the release project has exactly one tag step among its
        ' sub-actions.
        Dim tag = release.SubActions.OfType(Of CreateGitVersionTagAction).Single

        ' Under a test runner the step is fake, so its deploy is called as Invoke calls it outside one.
        Dim deploy = GetType(CreateGitVersionTagAction).GetMethod("InvokeDeploy", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' Reflection wraps what InvokeDeploy throws in TargetInvocationException, so the message
        ' is read from InnerException and has to name this folder.
        Dim ex = Assert.Throws(Of Reflection.TargetInvocationException)(Sub() deploy.Invoke(tag, {New EngineContext}))
        Assert.Equal(String.Format(Literals.NotAGitRepositoryColonParameter, folder.FullName), ex.InnerException.Message)
        folder.Delete(True)
    End Sub

End Class

Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Mail
Imports System.Net.Sockets
Imports Amazon.S3.Model
Imports DralaZa
Imports ValmeZo
Imports Git = LibGit2Sharp

''' <summary>
''' The services the release jobs talk to, started on free ports of 127.0.0.1 for the tests and
''' stopped after them: moto_server (S3 and SES) and the GitHub API stand-in of stubs/GitHubApi.
''' The program is pointed at them by its settings (SYDADEX_AWS_SERVICE_URL, AWS_ENDPOINT_URL_SES,
''' SYDADEX_GITHUB_API_URL), as a user would point it.
''' </summary>
Public Class ReleaseServices
    Implements IDisposable

    ''' <summary>
    ''' The GitHub API server is started with the argument Token=Login, so requests carrying this
    ''' token are answered as that login; the gist test checks Username against Login.
    ''' </summary>
    Public Const Token As String = "release-token"
    Public Const Login As String = "release-bot"
    ''' <summary>
    ''' Region named in the credential scope of each Ses query, so those queries reach the same
    ''' region's SES data the mail action uses.
    ''' </summary>
    Public Const SesRegion As String = "eu-west-1"

    ''' <summary>
    ''' One key for the EngineContext of each test, the S3 client of NewBucket, the buckets'
    ''' Credentials and the Authorization header of Ses.
    ''' </summary>
    Public ReadOnly Key As New AmazonKey("testing", "testing")

    ''' <summary>
    ''' Each server started by Start is killed in Dispose; the list is also the lock both URL
    ''' properties take, so two tests reading a property at once start one server, not two.
    ''' </summary>
    Private ReadOnly Processes As New List(Of Process)
    ''' <summary>
    ''' The value each environment variable had before its first Setting call, Nothing when it was
    ''' unset; Dispose writes these back.
    ''' </summary>
    Private ReadOnly OldSettings As New Dictionary(Of String, String)
    ''' <summary>
    ''' Nothing until the first read of AwsUrl starts moto_server; _GitHubUrl works the same way for
    ''' GitHubUrl.
    ''' </summary>
    Private _AwsUrl As String
    Private _GitHubUrl As String

    ''' <summary>
    ''' moto_server, started on first use; the S3 and SES clients are pointed at it.
    ''' </summary>
    Public ReadOnly Property AwsUrl As String
        Get
            ' Check, start and store happen under one lock; if Start throws, the field stays
            ' Nothing and the next read tries again on a new port.
            SyncLock Processes
                If _AwsUrl Is Nothing Then
                    ' New Uri(url).Port reads the chosen port back out of the URL for moto's -p
                    ' option; the probe is the bare URL, where any status counts as up.
                    Dim url = $"http://127.0.0.1:{FreePort()}"
                    Start("moto_server", $"-H 127.0.0.1 -p {New Uri(url).Port}", url)
                    _AwsUrl = url
                    ' Both variables get the same URL, one for the program's S3 client and one for
                    ' its SES client, so one moto process serves both.
                    Setting("SYDADEX_AWS_SERVICE_URL", url)
                    Setting("AWS_ENDPOINT_URL_SES", url)
                End If
                Return _AwsUrl
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' The GitHub API stand-in with one valid token, started on first use; Octokit is pointed at it.
    ''' </summary>
    Public ReadOnly Property GitHubUrl As String
        Get
            SyncLock Processes
                If _GitHubUrl Is Nothing Then
                    Dim url = $"http://127.0.0.1:{FreePort()}"
                    ' DOTNET_HOST_PATH, when set, names the dotnet host running the tests;
                    ' otherwise "dotnet" is looked up on the PATH.
                    Dim dotnet = If(Environment.GetEnvironmentVariable("DOTNET_HOST_PATH"), "dotnet")
                    ' The DLL path is quoted because it may hold spaces; Token=Login gives the
                    ' server its one valid token. The probe is /user, and any status counts there,
                    ' so an answer refusing the missing token still means the server is up.
                    Start(dotnet, $"""{GitHubApiDll()}"" {url} {Token}={Login}", $"{url}/user")
                    _GitHubUrl = url
                    Setting("SYDADEX_GITHUB_API_URL", url)
                End If
                Return _GitHubUrl
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' The bucket made on moto_server (started on first use), in its region.
    ''' </summary>
    Public Function NewBucket(bucket As AmazonS3Bucket) As AmazonS3Bucket
        ' Reading AwsUrl starts moto_server and sets SYDADEX_AWS_SERVICE_URL before the S3 client
        ' below is created.
        Assert.NotNull(AwsUrl)
        Using client = New EngineContext With {.AmazonKey = Key}.AmazonS3(bucket)
            ' The location constraint comes from the bucket's own Region, so the bucket is created
            ' in that region.
            Dim region As New PutBucketConfiguration With {.LocationConstraint = New Amazon.S3.BucketLocationConstraint(bucket.Region)}
            client.PutBucketAsync(New PutBucketRequest With {.BucketName = bucket.BucketName, .PutBucketConfiguration = region}).GetAwaiter.GetResult()
        End Using
        ' The same object passed in is returned, so a caller can create and use the bucket in one
        ' expression.
        Return bucket
    End Function

    ''' <summary>
    ''' Only the first old value of a name is kept, so after several Setting calls on one name
    ''' Dispose still restores the value from before all of them.
    ''' </summary>
    Public Sub Setting(name As String, value As String)
        If Not OldSettings.ContainsKey(name) Then OldSettings(name) = Environment.GetEnvironmentVariable(name)
        Environment.SetEnvironmentVariable(name, value)
    End Sub

    ''' <summary>
    ''' Binding port 0 on loopback lets the OS choose a free port; the listener is stopped at once
    ''' so the server started next can bind it.
    ''' </summary>
    Friend Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = DirectCast(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    ''' <summary>
    ''' The stand-in's build output (the test project references it, so it is built with the tests).
    ''' </summary>
    Private Shared Function GitHubApiDll() As String
        ' Walks up from the test output folder one parent at a time until a folder holding
        ' stubs/GitHubApi; past the root dir becomes Nothing and the next line throws.
        Dim dir = New DirectoryInfo(AppContext.BaseDirectory)
        While dir IsNot Nothing AndAlso Not Directory.Exists(Path.Combine(dir.FullName, "stubs", "GitHubApi"))
            dir = dir.Parent
        End While
        If dir Is Nothing Then Throw New FileNotFoundException("stubs/GitHubApi not found above the test folder")
        ' All of bin is searched, since each build configuration and target framework puts the DLL
        ' in its own subfolder; the most recently written copy is taken.
        Dim dll = New DirectoryInfo(Path.Combine(dir.FullName, "stubs", "GitHubApi", "bin")).
            GetFiles("GitHubApi.dll", SearchOption.AllDirectories).OrderByDescending(Function(f) f.LastWriteTimeUtc).FirstOrDefault
        If dll Is Nothing Then Throw New FileNotFoundException("GitHubApi.dll is not built")
        Return dll.FullName
    End Function

    ''' <summary>
    ''' Starts a server and waits until it answers at the address (any HTTP status counts).
    ''' </summary>
    Private Sub Start(program As String, arguments As String, probe As String)
        Dim info As New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Dim p = Process.Start(info)
        Processes.Add(p)
        ' The asynchronous reads keep draining both redirected pipes; a pipe nobody reads can fill
        ' and block the server's writes.
        p.BeginOutputReadLine()
        p.BeginErrorReadLine()
        Using http As New HttpClient With {.Timeout = TimeSpan.FromSeconds(2)}
            ' Up to 60 seconds in all, each probe limited to 2 seconds, with 200 ms between
            ' probes.
            Dim until = Date.UtcNow.AddSeconds(60)
            While Date.UtcNow < until
                ' A server that exits fails the start at once with its exit code instead of
                ' waiting out the 60 seconds.
                If p.HasExited Then Throw New InvalidOperationException($"{program} ended at start (exit code {p.ExitCode})")
                Try
                    ' Any HTTP answer, whatever its status, means the server listens; the response
                    ' itself is only disposed.
                    http.GetAsync(probe).GetAwaiter.GetResult().Dispose()
                    Return
                Catch ex As Exception When TypeOf ex Is HttpRequestException OrElse TypeOf ex Is TaskCanceledException
                    Threading.Thread.Sleep(200)
                End Try
            End While
        End Using
        Throw New TimeoutException($"{program} did not answer at {probe}")
    End Sub

    ''' <summary>
    ''' Sends an action of the SES query API to moto (signed for the region the mail action uses).
    ''' </summary>
    Public Function Ses(ParamArray form As String()) As String
        Dim fields = New List(Of KeyValuePair(Of String, String)) From {New KeyValuePair(Of String, String)("Version", "2010-12-01")}
        ' form holds name, value, name, value…; Ses("Action", "GetSendQuota") sends
        ' Version=2010-12-01 and Action=GetSendQuota. An odd count makes form(i + 1) out of range.
        For i = 0 To form.Length - 1 Step 2
            fields.Add(New KeyValuePair(Of String, String)(form(i), form(i + 1)))
        Next
        Using http As New HttpClient, content As New FormUrlEncodedContent(fields)
            ' The header carries the access key, today's UTC date and SesRegion as the credential
            ' scope; TryAddWithoutValidation passes the value without the header parser's checks.
            http.DefaultRequestHeaders.TryAddWithoutValidation("Authorization", $"AWS4-HMAC-SHA256 Credential={Key.AccessKey}/{Date.UtcNow:yyyyMMdd}/{SesRegion}/ses/aws4_request")
            Dim response = http.PostAsync(AwsUrl, content).GetAwaiter.GetResult
            Dim text = response.Content.ReadAsStringAsync.GetAwaiter.GetResult
            ' An error status throws with moto's reply as the message; otherwise the raw XML reply
            ' goes back for the caller to parse.
            If Not response.IsSuccessStatusCode Then Throw New HttpRequestException(text)
            Return text
        End Using
    End Function

    ''' <summary>
    ''' Settings are restored before the servers are stopped, and each process is disposed whether
    ''' or not killing it worked.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each old In OldSettings
            Environment.SetEnvironmentVariable(old.Key, old.Value)
        Next
        For Each p In Processes
            ' InvalidOperationException, raised when the process is already gone, is ignored so
            ' the remaining servers are still stopped.
            Try
                ' Kill(True) ends the whole process tree, so children of the started program do
                ' not outlive the tests; WaitForExit then allows up to 5 seconds.
                If Not p.HasExited Then p.Kill(True)
                p.WaitForExit(5000)
            Catch ex As InvalidOperationException
            End Try
            p.Dispose()
        Next
        ' Cleared so a second Dispose does not touch disposed processes.
        Processes.Clear()
    End Sub

End Class

''' <summary>
''' The release jobs of 003 (S3, SES, GitHub, git tags, markdown, a build step) run through 003's own
''' classes against the local services.
''' </summary>
<Collection("Release services")>
Public Class ReleaseJobsTests
    Implements IClassFixture(Of ReleaseServices)
    Implements IDisposable

    ''' <summary>
    ''' One fixture for every test of this class, so buckets, issues and send counts of earlier
    ''' tests stay on the same servers.
    ''' </summary>
    Private ReadOnly Services As ReleaseServices
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own temporary folder,
    ''' removed in Dispose.
    ''' </summary>
    Private ReadOnly Work As DirectoryInfo = Directory.CreateTempSubdirectory("release-jobs-")

    Public Sub New(services As ReleaseServices)
        Me.Services = services
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Files can be read-only, as git object files are, and the recursive delete fails on them,
        ' so every file is made Normal first.
        For Each f In Work.GetFiles("*", SearchOption.AllDirectories)
            f.Attributes = FileAttributes.Normal
        Next
        Work.Delete(True)
    End Sub

    Private Function Engine() As EngineContext
        Return New EngineContext With {.AmazonKey = Services.Key}
    End Function

    ''' <summary>
    ''' A new bucket on moto with the test key as its credentials.
    ''' </summary>
    Private Function NewBucket() As AmazonS3Bucket
        ' Format N gives 32 lowercase hex digits without hyphens, so the name has 40 characters, a
        ' valid bucket name no other test uses.
        Return Services.NewBucket(New AmazonS3Bucket($"release-{Guid.NewGuid:N}") With {.Credentials = Services.Key})
    End Function

    ''' <summary>
    ''' The path is relative to Work; missing parent folders are created and an existing file is
    ''' overwritten.
    ''' </summary>
    Private Function NewFile(relativePath As String, text As String) As FileInfo
        Dim file = New FileInfo(Path.Combine(Work.FullName, relativePath))
        file.Directory.Create()
        IO.File.WriteAllText(file.FullName, text)
        Return file
    End Function

    <Fact>
    Public Sub S3UploadDownloadAndCopy()
        Dim bucket = NewBucket()
        Dim site = Directory.CreateDirectory(Path.Combine(Work.FullName, "site"))
        NewFile("site/index.html", "<h1>Release</h1>")
        NewFile("site/img/logo.svg", "<svg/>")
        Dim engine = Me.Engine()

        ' The files go under the key prefix web with their subfolders, so site/img/logo.svg
        ' becomes web/img/logo.svg.
        engine.Execute(New UploadDirectoryToS3Action With {.Bucket = New AmazonS3BucketPath(bucket, "web"), .Directory = site})
        Assert.True(bucket.FileExists("web/index.html"))
        Assert.True(bucket.FileExists("web/img/logo.svg"))

        ' A copy inside the bucket, then a download of the copy into a down folder the test never
        ' creates, so the text check covers upload, copy and download together.
        engine.Execute(New CopyFileFromS3ToS3Action With {.Bucket = bucket, .SourcePath = "web/index.html", .TargetPath = "latest/index.html"})
        Dim target = New FileInfo(Path.Combine(Work.FullName, "down", "index.html"))
        engine.Execute(New DownloadFileFromS3Action With {.Bucket = bucket, .Path = "latest/index.html", .File = target})
        Assert.Equal("<h1>Release</h1>", IO.File.ReadAllText(target.FullName))
    End Sub

    <Fact>
    Public Sub S3FileLocationWritesAndReads()
        Dim bucket = NewBucket()
        Dim location = DirectCast(bucket.CreateFileLocation("notes/readme.txt"), AmazonS3FileLocation)
        Assert.Equal($"s3://{bucket.BucketName}/notes/readme.txt", location.Localizator)
        Assert.False(location.Exists)

        location.WriteText("release notes", Engine())
        Assert.True(location.Exists)
        ' ChrW(&HFEFF) is the byte order mark; trimming it makes the check pass whether or not
        ' WriteText puts one before the text.
        Assert.Equal("release notes", Text.Encoding.UTF8.GetString(location.ReadAllBytes).TrimStart(ChrW(&HFEFF)))
        Assert.Contains("notes/readme.txt", bucket.GetFiles.Select(Function(f) DirectCast(f, AmazonS3FileLocation).Path))
    End Sub

    <Fact>
    Public Sub SesMailGoesThroughTheStandIn()
        ' The sender's domain is verified on moto before anything is sent from it.
        Services.Ses("Action", "VerifyDomainIdentity", "Domain", "notify.example")
        ' The send count is shared by every test on this moto, so the test compares with the count
        ' before its own send, not with a fixed number.
        Dim sentBefore = SentLast24Hours()
        Dim message As New MailMessage With {.From = New MailAddress("release@notify.example", "Release"), .Subject = "Release 1.2", .Body = "Done"}
        message.To.Add("team@example.com")

        Engine().Execute(New AmazonSimpleMailAction With {.Key = Services.Key, .Message = message})
        Assert.Equal(sentBefore + 1, SentLast24Hours())
    End Sub

    Private Function SentLast24Hours() As Integer
        Dim reply = Xml.Linq.XDocument.Parse(Services.Ses("Action", "GetSendQuota"))
        ' The element is found by local name, whatever the reply's namespace; the value is parsed
        ' with the invariant culture, so 1.0 reads the same in any locale.
        Return CInt(Double.Parse(reply.Descendants.First(Function(e) e.Name.LocalName = "SentLast24Hours").Value, Globalization.CultureInfo.InvariantCulture))
    End Function

    <Fact>
    Public Sub GitHubIssueThroughTheLocator()
        Assert.NotNull(Services.GitHubUrl) ' starts the GitHub API stand-in on first use
        Dim github = Statics.Github
        Dim def As New GithubCreateIssue With {.Owner = "acme", .RepositoryName = "etl-issues", .Token = ReleaseServices.Token, .Labels = {"bug"}}

        Dim url = github.CreateGithubIssue(def, "Load failed", "The load job failed")
        ' Only this test creates issues in that repository, so the new issue is number 1 and the
        ' returned URL ends with its path.
        Assert.EndsWith("/acme/etl-issues/issues/1", url.ToString)
        ' Single also proves that one call made exactly one issue.
        Dim issue = New DralaZa.GitHubClient(ReleaseServices.Token).GetIssues("acme", "etl-issues").Single
        Assert.Equal("Load failed", issue.Title)
        Assert.Equal("bug", issue.Labels.Single.Name)
    End Sub

    <Fact>
    Public Sub GitHubGistAndTokenCheck()
        Assert.NotNull(Services.GitHubUrl) ' starts the GitHub API stand-in on first use
        ' Only the valid token verifies as Correct; any other result type for "wrong" counts as
        ' refused.
        Assert.Equal(ExecutionResultType.Correct, New GitHubToken(ReleaseServices.Token).Verify.ResultType)
        Assert.NotEqual(ExecutionResultType.Correct, New GitHubToken("wrong").Verify.ResultType)

        Dim client As New DralaZa.GitHubClient(ReleaseServices.Token)
        Dim newGist As New Octokit.NewGist With {.Description = "release log", .Public = False}
        newGist.Files.Add("release.log", "step 1 ok")
        ' The gist is created private with one file, then updated: a new description and a second
        ' line appended to the file.
        Dim gist = client.CreateGist(newGist)
        Dim update As New Octokit.GistUpdate With {.Description = "release log (final)"}
        update.Files.Add("release.log", New Octokit.GistFileUpdate With {.Content = "step 1 ok" & vbLf & "step 2 ok"})
        client.UpdateGist(gist.Id, update)

        Assert.Equal(ReleaseServices.Login, client.Username)
        ' The gist is picked from the list by Id, so other gists on the server do not disturb the
        ' check.
        Dim read = client.GetGists.Single(Function(g) g.Id = gist.Id)
        Assert.Equal("release log (final)", read.Description)
        Assert.EndsWith("step 2 ok", client.GetGistById(gist.Id).Files("release.log").Content)
    End Sub

    <Fact>
    Public Sub GitTagIsAppliedAndPushed()
        ' The tag is applied from the empty src subfolder, so the repository must be found above
        ' it.
        Dim local = CommittedRepositoryWithRemote("local")

        local.CreateSubdirectory("src").ApplyAndPushGitTag("v1.2.0", New GitHubToken)
        ' The tag has to reach the bare origin, not only the local repository.
        Using bare As New Git.Repository(local.FullName & ".git")
            Assert.NotNull(bare.Tags("v1.2.0"))
        End Using
    End Sub

    <Fact>
    Public Sub PushSendsTheBranchThatIsCheckedOut()
        Dim local = CommittedRepositoryWithRemote("branch-local", "release")

        Using folder As New GitDirectory(local)
            ' Push gets no branch name, so release arriving at the origin shows the checked-out
            ' branch is what is pushed.
            folder.Push(New GitHubToken)
        End Using
        Using bare As New Git.Repository(local.FullName & ".git")
            Assert.NotNull(bare.Branches("release"))
        End Using
    End Sub

    ' A repository with one commit, on the given branch if any, whose origin is a bare repository beside it named as it plus ".git".
    Private Function CommittedRepositoryWithRemote(name As String, Optional branch As String = Nothing) As DirectoryInfo
        ' The bare origin is created beside the folder as its name plus ".git", then the working
        ' repository in the folder itself.
        Dim local = Directory.CreateDirectory(Path.Combine(Work.FullName, name))
        Git.Repository.Init(local.FullName & ".git", True)
        Git.Repository.Init(local.FullName)
        Using repo As New Git.Repository(local.FullName)
            IO.File.WriteAllText(Path.Combine(local.FullName, "version.txt"), "1.2.0")
            Git.Commands.Stage(repo, "*")
            Dim who As New Git.Signature("release", "release@example.com", DateTimeOffset.Now)
            repo.Commit("first", who, who, New Git.CommitOptions)
            ' The new branch starts at the commit just made and is checked out, so HEAD names it.
            If branch IsNot Nothing Then Git.Commands.Checkout(repo, repo.Branches.Add(branch, repo.Head.Tip))
            repo.Network.Remotes.Add("origin", local.FullName & ".git")
        End Using
        Return local
    End Function

    <Fact>
    Public Sub MarkdownConverterFromTheLocator()
        Dim converter = Statics.MarkdownConverter
        ' The second argument rewrites each link URL, so notes.md has to come out as notes.html in
        ' the href.
        Dim html = converter.MarkDownTransform("# Release" & vbLf & vbLf & "See [notes](notes.md).", Function(u) u.Replace(".md", ".html"))
        Assert.Contains("<h1", html)
        Assert.Contains("href=""notes.html""", html)
    End Sub

    <Fact>
    Public Sub CopyStepOfTheRelease()
        Dim source = NewFile("build/Sydadex.msi", "package")
        Dim target = Directory.CreateDirectory(Path.Combine(Work.FullName, "publish"))
        ' The target already holds a file of that name with the text old, so the check shows the
        ' copy overwrites it.
        NewFile("publish/Sydadex.msi", "old")

        Engine().Execute(New CopyAction(source, target))
        Assert.Equal("package", IO.File.ReadAllText(Path.Combine(target.FullName, "Sydadex.msi")))
    End Sub

End Class

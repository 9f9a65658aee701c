Imports System.Data.Odbc
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports Amazon.S3.Model
Imports DralaZa
Imports Microsoft.AspNetCore.Builder
Imports Microsoft.IdentityModel.Tokens
Imports Sydadex.Sql
Imports ValmeZo
Imports ValmeZo.Language

''' <summary>
''' The web host of the README (WebHost.vb) over a site whose pages take a route parameter, list
''' files, read a file header and render markdown; its catalog is a SQLite database read through ODBC.
''' </summary>
Public Class SdlAndExpressionSite
    Implements IDisposable

    Public ReadOnly Root As DirectoryInfo = Directory.CreateTempSubdirectory("sydadex-sdl-web")
    Public ReadOnly Site As DirectoryInfo = Root.CreateSubdirectory("site")
    Public ReadOnly Host As WebApplication
    Public ReadOnly Client As HttpClient

    Public Sub New()
        WebLayerFixture.WriteCatalog(Root, Site, "rivers", "CREATE TABLE rivers (Name varchar(20), Km integer); INSERT INTO rivers VALUES ('Ebro', 930); INSERT INTO rivers VALUES ('Tajo', 1007);")
        File.WriteAllText(Path.Combine(Site.FullName, "river.cxml"), "---" & vbLf & "route='river/{name}.html'" & vbLf & "---" & vbLf &
            "<div><SET river=""(SELECT Name FROM rivers WHERE Name = @name)""><TABLE Data=""@river""/></SET></div>")
        File.WriteAllText(Path.Combine(Site.FullName, "index.cxml"),
            "<div><ul><FOR_EACH_FILE Path=""'" & Site.FullName & "'"" Pattern=""'*.md'""><li><TEXT_NODE Text=""@Filename""/></li></FOR_EACH_FILE></ul>" &
            "<SET_YAML Path=""'" & Path.Combine(Site.FullName, "river.cxml") & "'"" Variables=""'route'""><p><TEXT_NODE Text=""@route""/></p></SET_YAML></div>")
        File.WriteAllText(Path.Combine(Site.FullName, "notes.md"), "# Notes" & vbLf & vbLf & "Written in markdown." & vbLf)
        Host = WebHost.Start(Site, New LocalIssuer("http://127.0.0.1/issuer", New JsonWebKeySet))
        Client = New HttpClient With {.BaseAddress = New Uri(Host.Urls.First)}
    End Sub

    ''' <summary>The page at the path: its status and text.</summary>
    Public Function GetPage(path As String) As (Status As HttpStatusCode, Text As String)
        Dim response = Client.GetAsync(path).Result
        Return (response.StatusCode, response.Content.ReadAsStringAsync.Result)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Client.Dispose()
        Host.StopAsync().Wait()
        Root.Delete(True)
    End Sub

End Class

''' <summary>
''' Values that SDL, expressions and service errors kept: actions read back from their own SDL,
''' pages with route parameters, files and headers, log mails, script commands, console help and
''' the Calendas token check (in one collection with EngineJobsTests, which sets the Calendas address too).
''' </summary>
<Collection("Calendas address")>
Public Class SdlAndExpressionTests
    Implements IClassFixture(Of SdlAndExpressionSite)
    Implements IDisposable

    Private ReadOnly Web As SdlAndExpressionSite
    Private ReadOnly Work As DirectoryInfo = Directory.CreateTempSubdirectory("sdl-expression-")

    Public Sub New(web As SdlAndExpressionSite)
        Me.Web = web
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Work.Delete(True)
    End Sub

    Private Function NewFile(name As String, text As String) As FileInfo
        Dim file As New FileInfo(Path.Combine(Work.FullName, name))
        IO.File.WriteAllText(file.FullName, text)
        Return file
    End Function

    ' ---- 1. SDL keeps the values ----

    <Fact>
    Public Sub APrintableReportSavedAndOpenedKeepsItsLayout()
        Dim file = NewFile("Sales.prn", New PrintableReport With {.Layout = XDocument.Parse("<XtraReportsLayoutSerializer><Band Name=""Detail""/></XtraReportsLayoutSerializer>")}.FileContent)

        Dim report = PrintableReport.Open(file.ToFileLocation)

        Assert.Equal("Detail", report.Layout.Root.Element("Band").Attribute("Name").Value)
    End Sub

    <Fact>
    Public Sub ExecuteWorkflowActionReadFromItsSdlRunsItsWorkflow()
        Dim job = NewFile("step.job", "SHELL COMMAND (EXECUTABLE '/bin/echo' ARGUMENTS ('workflow step ran'))")
        Dim sdl = New ExecuteWorkflowAction(New Workflow(WorkflowType.CallAction) With {.WorkflowItems = {New Workflow(WorkflowType.ExecuteFile) With {.File = job}}.ToList}).SydadexSerialize

        Dim engine As New EngineContext
        Dim action = sdl.SydadexDeserialize(Of EngineAction)()
        engine.Execute(action)

        Assert.Equal(ActionStatus.Correct, action.Status)
        Assert.Contains("workflow step ran", engine.Log)
    End Sub

    <Fact>
    Public Sub APageListsFilesOfOnePatternAndReadsOneHeaderVariable()
        Dim page = Web.GetPage("index.html")

        Assert.True(page.Status = HttpStatusCode.OK, page.Text)
        Dim html = XDocument.Parse(page.Text)
        Assert.Equal({Path.Combine(Web.Site.FullName, "notes.md")}, html.Descendants("li").Select(Function(li) li.Value))
        Assert.Equal({"river/{name}.html"}, html.Descendants("p").Select(Function(p) p.Value))
    End Sub

    ' ---- 2. texts for Ansi sources ----

    <Fact>
    Public Sub APageWithARouteParameterQueriesTheOdbcCatalog()
        Dim page = Web.GetPage("river/Tajo.html")

        Assert.True(page.Status = HttpStatusCode.OK, page.Text)
        Dim rows = XDocument.Parse(page.Text).Descendants("table").Single.Elements("tr").Select(Function(tr) tr.Elements("td").Select(Function(td) td.Value).ToArray).ToList
        Assert.Equal({New String() {"Tajo"}}, rows)
    End Sub

    ' ---- 3. plain texts as text constants ----

    <Fact>
    Public Sub AJobSendsItsLogByMail()
        Dim engine As New EngineContext
        Dim job = "JOB (SHELL COMMAND (EXECUTABLE '/bin/echo' ARGUMENTS ('night run'))) NAME 'Nightly load' SEND LOG TO ('ops@example.com')".SydadexDeserialize(Of EngineAction)()
        engine.Execute(job)

        Dim mail = Assert.Single(DirectCast(job, JobAction).FinalAction.AllActions.OfType(Of SendLogMailAction))
        Assert.Equal(ActionStatus.Correct, mail.Status)
        Assert.Contains(Literals.EmailNotSendedParenthesesBecauseIsTesting, engine.Log)
    End Sub

    <Fact>
    Public Sub AMarkdownPageIsRendered()
        Dim page = Web.GetPage("notes.html")

        Assert.True(page.Status = HttpStatusCode.OK, page.Text)
        Assert.Contains("Written in markdown.", page.Text)
    End Sub

    ' ---- 4. script commands become their actions ----

    <Fact>
    Public Sub ACmdLineInAScriptRunsTheProgram()
        Dim script As New ExecuteTelviZoCodeAction("CMD sh -c 'echo from the cmd line'", "Script", Nothing)
        Dim engine As New EngineContext
        engine.Execute(script)

        Assert.IsType(Of CmdAction)(Assert.Single(script.SubActions))
        Assert.Equal(ActionStatus.Correct, script.Status)
        Assert.Contains("from the cmd line", engine.Log)
    End Sub

    ' ---- 5. console help ----

    <Fact>
    Public Sub ConsoleHelpShowsTheDescriptionOfEachCommand()
        Dim before = Console.Out
        Dim output As New StringWriter
        Console.SetOut(output)
        Try
            Call New EngineJobsTests.ToolProgram().Execute({"help"})
        Finally
            Console.SetOut(before)
        End Try

        Assert.Contains("greet <name> <punctuation*>: Greets someone", output.ToString)
        Assert.Contains("db: Database commands", output.ToString)
    End Sub

    ' ---- 6. Calendas token ----

    <Fact>
    Public Sub ABadCalendasTokenRaisesInvalidCalendasTokenException()
        ' EngineJobsTests points Calendas at nothing once; this server is used from here on.
        Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(GetType(EngineJobsTests).TypeHandle)
        Dim port = FreePort()
        Dim listener As New HttpListener
        listener.Prefixes.Add($"http://127.0.0.1:{port}/")
        listener.Start()
        Dim before = Environment.GetEnvironmentVariable("SYDADEX_CALENDAS_API_URL")
        Environment.SetEnvironmentVariable("SYDADEX_CALENDAS_API_URL", $"http://127.0.0.1:{port}/")
        Dim requested As String = Nothing
        Dim server = Task.Run(Sub()
                                  Dim context = listener.GetContext()
                                  requested = context.Request.Url.AbsolutePath
                                  Dim body = Text.Encoding.UTF8.GetBytes(New JsonExceptionMessage With {.StatusCode = HttpStatusCode.NotFound, .Exception = "Sydadex.Calendas.TokenNotFoundException", .Message = "Token not found"}.JsonSerialize)
                                  context.Response.StatusCode = 404
                                  context.Response.ContentType = "application/json"
                                  context.Response.OutputStream.Write(body, 0, body.Length)
                                  context.Response.Close()
                              End Sub)
        Try
            Dim ex = Assert.Throws(Of InvalidCalendasTokenException)(Function() New CalendasClient("bad-token").ValidateToken())
            Assert.Equal("Token not found", ex.Message)
            Assert.Equal("/v1/token/bad-token", requested)
        Finally
            Environment.SetEnvironmentVariable("SYDADEX_CALENDAS_API_URL", before)
            listener.Close()
        End Try
    End Sub

    Private Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = DirectCast(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

End Class

''' <summary>
''' An S3 action read back from its SDL, against the moto_server of the release jobs (one class at
''' a time: the service address is a setting of the process).
''' </summary>
<Collection("Release services")>
Public Class SdlS3Tests
    Implements IClassFixture(Of ReleaseServices)

    Private ReadOnly Services As ReleaseServices

    Public Sub New(services As ReleaseServices)
        Me.Services = services
    End Sub

    <Fact>
    Public Sub UploadFileToS3ActionReadFromItsSdlUploadsToItsPath()
        Assert.NotNull(Services.AwsUrl)
        Dim engine As New EngineContext With {.AmazonKey = Services.Key}
        Dim bucket As New AmazonS3Bucket($"sdl-{Guid.NewGuid:N}") With {.Credentials = Services.Key}
        Using client = engine.AmazonS3(bucket)
            client.PutBucketAsync(New PutBucketRequest With {.BucketName = bucket.BucketName, .PutBucketConfiguration = New PutBucketConfiguration With {.LocationConstraint = New Amazon.S3.BucketLocationConstraint(bucket.Region)}}).GetAwaiter.GetResult()
        End Using
        Dim file As New FileInfo(Path.Combine(Path.GetTempPath(), $"sdl-{Guid.NewGuid:N}.txt"))
        IO.File.WriteAllText(file.FullName, "uploaded")
        Dim sdl = New UploadFileToS3Action With {.Bucket = bucket, .File = file, .Path = "docs/readme.txt"}.SydadexSerialize

        Dim action = sdl.SydadexDeserialize(Of EngineAction)()
        engine.Execute(action)

        Assert.Equal(ActionStatus.Correct, action.Status)
        Assert.True(bucket.FileExists("docs/readme.txt"))
        file.Delete()
    End Sub

End Class

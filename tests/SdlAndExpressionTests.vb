Imports System.IO
Imports System.Net
Imports DralaZa
Imports Sydadex.Sql
Imports ValmeZo
Imports ValmeZo.Language

''' <summary>
''' Values that SDL, expressions and service errors kept: actions read back from their own SDL,
''' pages with route parameters, files and headers, log mails, script commands, console help and
''' the Calendas token check (in one collection with EngineJobsTests, which sets the Calendas address too).
''' </summary>
<Collection("Calendas address")>
Public Class SdlAndExpressionTests
    Implements IClassFixture(Of WebLayerFixture)
    Implements IDisposable

    ''' <summary>
    ''' Web-layer fixture shared by every test of this class through IClassFixture; the page tests
    ''' below read its site through GetPage and Site.
    ''' </summary>
    Private ReadOnly Web As WebLayerFixture
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so each test gets its own temporary
    ''' folder, and Dispose removes that folder afterwards.
    ''' </summary>
    Private ReadOnly Work As DirectoryInfo = Directory.CreateTempSubdirectory("sdl-expression-")

    Public Sub New(web As WebLayerFixture)
        Me.Web = web
    End Sub

    ''' <summary>
    ''' Recursive delete, because the report test leaves both the saved source file and the
    ''' generated output in this folder.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Work.Delete(True)
    End Sub

    ''' <summary>
    ''' Writes the text to a file of that name inside Work, replacing any earlier file of the same
    ''' name, and returns the FileInfo so a test can pass it on to an action.
    ''' </summary>
    Private Function NewFile(name As String, text As String) As FileInfo
        Dim file As New FileInfo(Path.Combine(Work.FullName, name))
        IO.File.WriteAllText(file.FullName, text)
        Return file
    End Function

    ' ---- 1. SDL keeps the values ----

    <Fact>
    Public Sub APrintableReportSavedAndOpenedKeepsItsLayout()
        ' FileContent is the report as it is written to disk; saving it as Sales.prn and opening
        ' that file again tests the whole write-and-read path, not only the object in memory.
        Dim file = NewFile("Sales.prn", New PrintableReport With {.Layout = XDocument.Parse("<XtraReportsLayoutSerializer><Band Name=""Detail""/></XtraReportsLayoutSerializer>")}.FileContent)

        Dim report = PrintableReport.Open(file.ToFileLocation)

        ' The one Band element and its Name attribute must come back unchanged from the file.
        Assert.Equal("Detail", report.Layout.Root.Element("Band").Attribute("Name").Value)
    End Sub

    ''' <summary>
    ''' The workflow is turned into SDL text and read back before it runs, so the test checks that
    ''' the nested ExecuteFile item and its file survive serialization.
    ''' </summary>
    <Fact>
    Public Sub ExecuteWorkflowActionReadFromItsSdlRunsItsWorkflow()
        ' The job file holds one shell command in SDL. Its echo output is the only sign in the log
        ' that the inner file really ran.
        Dim job = NewFile("step.job", "SHELL COMMAND (EXECUTABLE '/bin/echo' ARGUMENTS ('workflow step ran'))")
        Dim sdl = New ExecuteWorkflowAction(New Workflow(WorkflowType.CallAction) With {.WorkflowItems = {New Workflow(WorkflowType.ExecuteFile) With {.File = job}}.ToList}).SydadexSerialize

        Dim engine As New EngineContext
        ' Reading the text as the base EngineAction makes the reader choose the concrete action
        ' type from the SDL itself.
        Dim action = sdl.SydadexDeserialize(Of EngineAction)()
        engine.Execute(action)

        Assert.Equal(ActionStatus.Correct, action.Status)
        ' Checking the log as well as the status shows the step was executed, not only parsed.
        Assert.Contains("workflow step ran", engine.Log)
    End Sub

    <Fact>
    Public Sub APageListsFilesOfOnePatternAndReadsOneHeaderVariable()
        Dim page = Web.GetPage("index.html")

        ' Passing page.Text as the message puts the served body in the failure report when the
        ' status is not OK.
        Assert.True(page.Status = HttpStatusCode.OK, page.Text)
        Dim html = XDocument.Parse(page.Text)
        ' Exactly one list item is expected: the full path of notes.md inside the fixture's site.
        Assert.Equal({Path.Combine(Web.Site.FullName, "notes.md")}, html.Descendants("li").Select(Function(li) li.Value))
        ' The paragraph holds the header variable's text as written, with the braces of the route
        ' left unexpanded.
        Assert.Equal({"river/{name}.html"}, html.Descendants("p").Select(Function(p) p.Value))
    End Sub

    ' ---- 2. texts for Ansi sources ----

    <Theory>
    <InlineData("Tajo", "Tajo")>
    <InlineData("Rio-Tinto", "Rio-Tinto")>
    <InlineData("D%27Artagnan", "D'Artagnan")>
    <InlineData("select", "select")>
    Public Sub APageWithARouteParameterQueriesTheOdbcCatalog(segment As String, name As String)
        ' The segment goes into the URL as typed. For "D%27Artagnan" the page must show
        ' "D'Artagnan", so the value is decoded before it reaches the query. An apostrophe, or the
        ' SQL keyword "select", must still give one matching row.
        Dim page = Web.GetPage($"river/{segment}.html")

        Assert.True(page.Status = HttpStatusCode.OK, page.Text)
        ' Each table row becomes an array of its cell texts. Single also requires the page to
        ' contain exactly one table.
        Dim rows = XDocument.Parse(page.Text).Descendants("table").Single.Elements("tr").Select(Function(tr) tr.Elements("td").Select(Function(td) td.Value).ToArray).ToList
        ' Exactly one row with exactly one cell equal to the decoded name is expected.
        Assert.Equal({New String() {name}}, rows)
    End Sub

    ' ---- 3. plain texts as text constants ----

    <Fact>
    Public Sub AJobSendsItsLogByMail()
        Dim engine As New EngineContext
        ' SEND LOG TO inside the JOB text must turn into a log-mail action that is part of the
        ' job's final action.
        Dim job = "JOB (SHELL COMMAND (EXECUTABLE '/bin/echo' ARGUMENTS ('night run'))) NAME 'Nightly load' SEND LOG TO ('ops@example.com')".SydadexDeserialize(Of EngineAction)()
        engine.Execute(job)

        ' Assert.Single fails if the final action holds no log-mail action or more than one.
        Dim mail = Assert.Single(DirectCast(job, JobAction).FinalAction.AllActions.OfType(Of SendLogMailAction))
        Assert.Equal(ActionStatus.Correct, mail.Status)
        ' The engine log must contain the Literals.EmailNotSendedParenthesesBecauseIsTesting text,
        ' which is what the engine writes for this mail under the test run.
        Assert.Contains(Literals.EmailNotSendedParenthesesBecauseIsTesting, engine.Log)
    End Sub

    <Fact>
    Public Sub APrintableReportMailsItsFileUnderItsPlainSubject()
        ' An empty layout root is enough here, because only the mail and the output file are
        ' checked.
        Dim prn = NewFile("Sales.prn", New PrintableReport With {.Layout = XDocument.Parse("<XtraReportsLayoutSerializer/>")}.FileContent)
        ' With SendMail set, generating the report must also create a SendMailAction under it that
        ' carries the subject, the content and the output file.
        Dim report As New GeneratePrintableReportAction With {.SourceFile = prn, .OutputDirectory = Work, .Extension = FileExtensions.Txt,
            .SendMail = True, .Subject = "Sales report (May)", .Content = "May's sales, attached.", .ToAdresses = {"boss@example.com"}}
        ' In VB a method called directly on a New expression needs Call to stand as a statement.
        Call New EngineContext().Execute(report)

        Assert.Equal(ActionStatus.Correct, report.Status)
        ' The Using block disposes the sent message once its subject, body and attachment have
        ' been checked.
        Using mail = Assert.Single(report.AllActions.OfType(Of SendMailAction)).SentMessage
            Assert.Equal("Sales report (May)", mail.Subject)
            Assert.Equal("May's sales, attached.", mail.Body)
            ' The attachment name comes from the source file's base name plus the Txt extension,
            ' so Sales.prn becomes Sales.txt.
            Assert.Equal("Sales.txt", Assert.Single(mail.Attachments).Name)
        End Using
        ' The output must also stay in OutputDirectory after it is mailed.
        Assert.True(IO.File.Exists(Path.Combine(Work.FullName, "Sales.txt")))
    End Sub

    <Fact>
    Public Sub AMarkdownPageIsRendered()
        ' The site holds notes.md (see the index test), so asking for notes.html must give that
        ' markdown rendered as a page.
        Dim page = Web.GetPage("notes.html")

        Assert.True(page.Status = HttpStatusCode.OK, page.Text)
        Assert.Contains("Written in markdown.", page.Text)
    End Sub

    ' ---- 4. script commands become their actions ----

    <Fact>
    Public Sub ACmdLineInAScriptRunsTheProgram()
        ' One CMD line of script code. The two constructor arguments after it are a name and
        ' Nothing.
        Dim script As New ExecuteTelviZoCodeAction("CMD sh -c 'echo from the cmd line'", "Script", Nothing)
        Dim engine As New EngineContext
        engine.Execute(script)

        ' The script must expand into exactly one sub-action, and it must be a CmdAction.
        Assert.IsType(Of CmdAction)(Assert.Single(script.SubActions))
        Assert.Equal(ActionStatus.Correct, script.Status)
        Assert.Contains("from the cmd line", engine.Log)
    End Sub

    ' ---- 5. console help ----

    <Fact>
    Public Sub ConsoleHelpShowsTheDescriptionOfEachCommand()
        ' Console.Out is swapped for a StringWriter so the help text can be read. The Finally puts
        ' the original writer back even if Execute throws, so later tests write to the real
        ' console.
        Dim before = Console.Out
        Dim output As New StringWriter
        Console.SetOut(output)
        Try
            Call New EngineJobsTests.ToolProgram().Execute({"help"})
        Finally
            Console.SetOut(before)
        End Try

        ' Each help line has the form command, its arguments, a colon, then the description.
        Assert.Contains("greet <name> <punctuation*>: Greets someone", output.ToString)
        Assert.Contains("db: Database commands", output.ToString)
    End Sub

    ' ---- 6. Calendas token ----

    <Fact>
    Public Sub ABadCalendasTokenRaisesInvalidCalendasTokenException()
        ' EngineJobsTests points Calendas at nothing once; this server is used from here on.
        Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(GetType(EngineJobsTests).TypeHandle)
        ' The listener binds a free port on the loopback address, and the environment variable
        ' points the Calendas client at it. The previous value is kept so it can be restored in
        ' the Finally.
        Dim port = ReleaseServices.FreePort()
        Dim listener As New HttpListener
        listener.Prefixes.Add($"http://127.0.0.1:{port}/")
        listener.Start()
        Dim before = Environment.GetEnvironmentVariable("SYDADEX_CALENDAS_API_URL")
        Environment.SetEnvironmentVariable("SYDADEX_CALENDAS_API_URL", $"http://127.0.0.1:{port}/")
        Dim requested As String = Nothing
        ' The server handles exactly one request. It records the path and answers 404 with a JSON
        ' error naming the token exception.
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
            ' ValidateToken must turn that JSON error into InvalidCalendasTokenException and take
            ' the exception message from the body.
            Dim ex = Assert.Throws(Of InvalidCalendasTokenException)(Function() New CalendasClient("bad-token").ValidateToken())
            Assert.Equal("Token not found", ex.Message)
            ' requested is set on the server thread before the response is closed, so it already
            ' holds the path when the client's call has failed. The token travels in the URL path.
            Assert.Equal("/v1/token/bad-token", requested)
        Finally
            ' Restoring the variable and closing the listener even after a failure keeps later
            ' tests in the collection from reaching this server.
            Environment.SetEnvironmentVariable("SYDADEX_CALENDAS_API_URL", before)
            listener.Close()
        End Try
    End Sub

End Class

''' <summary>
''' An S3 action read back from its SDL, against the moto_server of the release jobs (one class at
''' a time: the service address is a setting of the process).
''' </summary>
<Collection("Release services")>
Public Class SdlS3Tests
    Implements IClassFixture(Of ReleaseServices)

    ''' <summary>
    ''' The fixture comes from IClassFixture and provides the key, bucket creation and the
    ''' moto_server address.
    ''' </summary>
    Private ReadOnly Services As ReleaseServices

    Public Sub New(services As ReleaseServices)
        Me.Services = services
    End Sub

    <Fact>
    Public Sub UploadFileToS3ActionReadFromItsSdlUploadsToItsPath()
        ' The engine carries the same key the bucket uses, so the deserialized action can
        ' authenticate when it runs.
        Dim engine As New EngineContext With {.AmazonKey = Services.Key}
        ' A random bucket name keeps runs and other tests from sharing a bucket.
        Dim bucket = Services.NewBucket(New AmazonS3Bucket($"sdl-{Guid.NewGuid:N}") With {.Credentials = Services.Key})
        Dim file As New FileInfo(Path.Combine(Path.GetTempPath(), $"sdl-{Guid.NewGuid:N}.txt"))
        IO.File.WriteAllText(file.FullName, "uploaded")
        ' Bucket, local file and target path are all written into the SDL. The action that runs is
        ' the one read back from that text.
        Dim sdl = New UploadFileToS3Action With {.Bucket = bucket, .File = file, .Path = "docs/readme.txt"}.SydadexSerialize

        Dim action = sdl.SydadexDeserialize(Of EngineAction)()
        engine.Execute(action)

        Assert.Equal(ActionStatus.Correct, action.Status)
        ' The object must exist in the bucket under the Path of the action, not under the local
        ' file's name.
        Assert.True(bucket.FileExists("docs/readme.txt"))
        file.Delete()
    End Sub

End Class

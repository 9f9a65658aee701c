Imports System.IO
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql

''' <summary>
''' Tests in one xUnit collection do not run in parallel with each other, which matters because the
''' static constructor sets process-wide environment variables.
''' </summary>
<Collection("Calendas address")>
Public Class EngineJobsTests
    Implements IDisposable

    ''' <summary>
    ''' Runs before this class's first test, so the Calendas, audit and update calls of every test
    ''' here fail locally instead of reaching a real server.
    ''' </summary>
    Shared Sub New()
        ' Calendas, audit and update servers: this machine, on a port where nothing listens.
        Environment.SetEnvironmentVariable("SYDADEX_CALENDAS_API_URL", "http://127.0.0.1:9/")
        Environment.SetEnvironmentVariable("SYDADEX_AUDIT_URL", "http://127.0.0.1:9/")
        Environment.SetEnvironmentVariable("SYDADEX_UPDATES_URL", "http://127.0.0.1:9/")
    End Sub

    ''' <summary>
    ''' Every folder made through NewFolder, so that Dispose can delete them all.
    ''' </summary>
    Private ReadOnly Folders As New List(Of DirectoryInfo)

    Private Function NewFolder() As DirectoryInfo
        ' A GUID without dashes keeps folder names unique across tests and runs.
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "enginejobs-" & Guid.NewGuid().ToString("N")))
        Folders.Add(folder)
        Return folder
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each folder In Folders
            Try
                ' An IOException, for example from a file still held open, is swallowed so one
                ' folder that cannot be deleted does not stop the rest.
                folder.Delete(True)
            Catch ex As IOException
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Reads the SDL as an action and runs it on the given engine or on a new one. Callers pass
    ''' their own engine when they need its log afterwards.
    ''' </summary>
    Private Shared Function Run(sdl As String, Optional engine As EngineContext = Nothing) As EngineAction
        Dim action = sdl.SydadexDeserialize(Of EngineAction)()
        engine = If(engine, New EngineContext)
        engine.Execute(action)
        Return action
    End Function

    ' ---- a tree of actions with its log and statuses ----

    <Fact>
    Public Sub AJobReadFromSdlRunsItsCommandsAndLogsTheirOutput()
        Dim engine As New EngineContext
        ' The second argument carries its own double quotes, so 'echo second step' reaches sh -c
        ' as one script.
        Dim job = Run("JOB (SHELL COMMAND (EXECUTABLE '/bin/echo' ARGUMENTS ('first step')), " &
                      "SHELL COMMAND (EXECUTABLE '/bin/sh' ARGUMENTS ('-c', '""echo second step""'))) NAME 'Nightly'", engine)

        Assert.IsType(Of JobAction)(job)
        Assert.Equal(ActionStatus.Correct, job.Status)
        ' Checks each action in the tree, not only the job's own status.
        Assert.True(job.AllActions.All(Function(a) a.IsCompletedSuccefully))
        Dim log = job.TextLog(engine)
        Assert.Contains("Nightly", log)
        Assert.Contains("first step", log)
        Assert.Contains("second step", log)
        ' The first step's output appears before the second's, so the commands ran in the order
        ' written.
        Assert.True(log.IndexOf("first step") < log.IndexOf("second step"))
    End Sub

    <Fact>
    Public Sub AnActionStatementInAScriptRunsAsItsAction()
        ' The second statement is an ACTION statement. It must become the action it names, not a
        ' non-query sent as SQL.
        Dim script As New ExecuteTelviZoCodeAction("SELECT 1 AS One;" & vbLf & "ACTION SHELL COMMAND (EXECUTABLE '/bin/echo' ARGUMENTS ('from the script'));", "Script", Nothing)
        Dim actions = script.SubActions.ToList
        Assert.IsType(Of ExecuteQueryAction)(actions(0))
        Assert.IsNotType(Of ExecuteNonQueryAction)(actions(1))
        ' Compares against the type the same text gives when read directly, so the test does not
        ' depend on a class name.
        Assert.Equal("SHELL COMMAND (EXECUTABLE '/bin/echo' ARGUMENTS ('from the script'))".SydadexDeserialize(Of EngineAction)().GetType, actions(1).GetType)
    End Sub

    <Fact>
    Public Sub AScriptFileRunsWithoutItsYamlHeader()
        Dim file As New FileInfo(Path.Combine(NewFolder().FullName, "Report.sql"))
        ' A YAML header between '---' lines comes before the SQL.
        IO.File.WriteAllText(file.FullName, "---" & vbLf & "title: Report" & vbLf & "---" & vbLf & "SELECT 1 AS One;")
        Dim script As New ExecuteTelviZoCodeAction(file)
        ' Code holds the text after the header, so the header's title never reaches the SQL.
        Assert.DoesNotContain("title", script.Code)
        Assert.IsType(Of ExecuteQueryAction)(Assert.Single(script.SubActions))
    End Sub

    <Fact>
    Public Sub AJobSavesItsTextLogInTheMonthlyLogFolder()
        Dim folder = NewFolder()
        Dim environment = ValmeZo.Config.Common.Environment
        Dim before = environment.BakDirectory
        ' BakDirectory belongs to the shared configuration, so it is swapped for a temporary
        ' folder and restored in Finally for the tests that follow.
        environment.BakDirectory = folder
        Try
            ' The default engine takes its folders from the configuration just changed, so the
            ' saved log should land under the temporary folder.
            Dim engine = EngineContext.Default()
            Dim job = Run("JOB (SHELL COMMAND (EXECUTABLE '/bin/echo' ARGUMENTS ('logged line'))) NAME 'Logged'", engine)

            Dim saved = job.LogFile(engine)
            Assert.True(saved.Exists)
            Assert.StartsWith(folder.FullName, saved.FullName)
            Dim text = File.ReadAllText(saved.FullName)
            Assert.Contains("logged line", text)
            ' The summary literal shows the saved text includes the summary part along with the
            ' command output.
            Assert.Contains(Literals.SummaryColon, text)
        Finally
            environment.BakDirectory = before
        End Try
    End Sub

    <Fact>
    Public Sub AnEmptyJobOnlyLogsThatItHasNothingToDo()
        Dim engine As New EngineContext
        Dim job As New JobAction With {.Name = "Empty"}
        ' A job with no actions still ends Correct; the only thing it logs is that there is
        ' nothing to do.
        engine.Execute(job)

        Assert.Equal(ActionStatus.Correct, job.Status)
        Assert.Contains(Literals.ThisJobHasNoActionDefined, engine.Log)
    End Sub

    <Fact>
    Public Sub StatusChangesFollowTheRun()
        Dim seen As New List(Of ExecutionStatus)
        Dim good As New ShellCommandAction With {.Executable = New FileInfo("/bin/true")}
        ' StatusChanged reports Executing and then the final status.
        AddHandler good.StatusChanged, Sub(a, st) seen.Add(st)
        Call New EngineContext().Execute(good)
        Assert.Equal({ExecutionStatus.Executing, ExecutionStatus.Correct}, seen)

        seen.Clear()
        Dim bad As New ShellCommandAction With {.Executable = New FileInfo("/no/such/tool")}
        AddHandler bad.StatusChanged, Sub(a, st) seen.Add(st)
        ' The failing run throws out of Execute, yet the handler still sees Error.
        Assert.ThrowsAny(Of Exception)(Sub() Call New EngineContext().Execute(bad))
        Assert.Equal({ExecutionStatus.Executing, ExecutionStatus.Error}, seen)
    End Sub

    <Fact>
    Public Sub AFailingActionMarksTheJobAsErrorAndStopsTheRest()
        Dim engine As New EngineContext
        ' START runs sh with a parameter whose value is a quoted string, and the step fails with a
        ' message naming 'no such script'. The echo after it must never run.
        Dim job = ("JOB (START (FILENAME '/bin/sh' PARAMS ((NAME 'c' EXPRESSION '''no such script'''))), " &
                  "SHELL COMMAND (EXECUTABLE '/bin/echo' ARGUMENTS ('never printed'))) NAME 'Broken'").SydadexDeserialize(Of JobAction)()

        Assert.ThrowsAny(Of Exception)(Sub() engine.Execute(job))

        Assert.Equal(ActionStatus.Error, job.Status)
        Assert.True(job.MainAction.IsError)
        Dim failed = job.AllActions.OfType(Of StartAction)().Single()
        Assert.Equal(ActionStatus.Error, failed.Status)
        Assert.Contains("no such script", failed.ExceptionMessage)
        ' Every enclosing action fails with the same exception; only the innermost writes it.
        Assert.Equal(1, engine.Log.Split("no such script").Length - 1)
        Assert.DoesNotContain("never printed", engine.Log)
        ' The closing steps still run after the failure.
        Assert.True(job.FinalAction.IsFinished)
    End Sub

    <Fact>
    Public Sub AJobFileRunsAnotherJobFileNamedRelativeToIt()
        Dim folder = NewFolder()
        File.WriteAllText(Path.Combine(folder.FullName, "inner.job"), "JOB (SHELL COMMAND (EXECUTABLE '/bin/echo' ARGUMENTS ('from the inner job'))) NAME 'Inner'")
        ' The outer job names inner.job by a relative path, which must resolve against the folder
        ' of outer.job.
        File.WriteAllText(Path.Combine(folder.FullName, "outer.job"), "JOB (EXECUTE JOB (FILE 'inner.job')) NAME 'Outer'")
        Dim engine As New EngineContext

        Dim run As New ExecuteJobAction With {.File = New FileInfo(Path.Combine(folder.FullName, "outer.job"))}
        engine.Execute(run)

        Assert.Equal(ActionStatus.Correct, run.Status)
        Assert.Contains("from the inner job", engine.Log)
        ' AllActions lists Outer and then Inner, so the inner job is part of the outer run's tree.
        Assert.Equal({"Outer", "Inner"}, run.AllActions.OfType(Of JobAction)().Select(Function(j) j.Name).ToArray())
    End Sub

    <Fact>
    Public Sub ParallelActionsAllRunAndOneFailureFailsTheWhole()
        ' ParallelExecution runs both echoes as branches of one action.
        Dim ok As New ExecuteActionsAction With {.ParallelExecution = True, .Actions = {
            New ShellCommandAction With {.Executable = New FileInfo("/bin/echo"), .Arguments = {"left"}},
            New ShellCommandAction With {.Executable = New FileInfo("/bin/echo"), .Arguments = {"right"}}}}
        Dim engine As New EngineContext
        engine.Execute(ok)
        Assert.Equal(ActionStatus.Correct, ok.Status)
        Assert.All(ok.SubActions(), Sub(a) Assert.Equal(ActionStatus.Correct, a.Status))
        ' The branches belong to the call tree, so their output is in the log.
        Assert.Contains("left", engine.Log)
        ' The text log of the parallel action itself also holds the branch output.
        Assert.Contains("right", ok.TextLog(engine))

        ' One branch runs a program that does not exist. The whole action fails, and its message
        ' names that path.
        Dim broken As New ExecuteActionsAction With {.ParallelExecution = True, .Actions = {
            New ShellCommandAction With {.Executable = New FileInfo("/bin/echo"), .Arguments = {"fine"}},
            New ShellCommandAction With {.Executable = New FileInfo("/no/such/program")}}}
        Assert.ThrowsAny(Of Exception)(Sub() engine.Execute(broken))
        Assert.Equal(ActionStatus.Error, broken.Status)
        Assert.Contains("/no/such/program", broken.ExceptionMessage)
    End Sub

    <Fact>
    Public Sub ParallelBranchesRunWithTheCallersSettingsNotTheDefaultOnes()
        Dim environment = ValmeZo.Config.Common.Environment
        Dim before = environment.BakDirectory
        environment.BakDirectory = New DirectoryInfo(Path.Combine(Path.GetTempPath(), "configured"))
        Try
            ' A concurrent bag, because both branches add to it at the same time.
            Dim seen As New Concurrent.ConcurrentBag(Of String)
            Dim engine As New EngineContext With {.BakDirectory = New DirectoryInfo(Path.Combine(Path.GetTempPath(), "this job's"))}
            engine.Execute(New ExecuteActionsAction With {.ParallelExecution = True, .Actions = {
                New TaskAction(Sub(e) seen.Add(e.BakDirectory.Name), "one"),
                New TaskAction(Sub(e) seen.Add(e.BakDirectory.Name), "two")}})

            ' Both branches see the engine's folder, not the 'configured' one from the shared
            ' configuration. Both entries are equal, so the bag's order does not matter.
            Assert.Equal({"this job's", "this job's"}, seen.ToArray())
        Finally
            environment.BakDirectory = before
        End Try
    End Sub

    <Fact>
    Public Sub CancellingStopsTheTreeAndMarksItAsError()
        Dim engine As New EngineContext
        ' The first task cancels the engine, so the echo after it must not run.
        Dim tree As New ExecuteActionsAction With {.Name = "Cancelled run", .Actions = {
            New TaskAction(Sub(e) e.Cancel(), "user presses cancel"),
            New ShellCommandAction With {.Executable = New FileInfo("/bin/echo"), .Arguments = {"too late"}}}}

        Assert.ThrowsAny(Of Exception)(Sub() engine.Execute(tree))

        ' Cancellation gives IsCanceled together with an Error execution status and a logged
        ' cancel message.
        Assert.True(tree.IsCanceled)
        Assert.Equal(ExecutionStatus.Error, tree.ExecutionStatus)
        Assert.Contains(Literals.ActionCanceledByTheUser, engine.Log)
        Assert.DoesNotContain("too late", engine.Log)
    End Sub

    ' ---- control flow ----

    <Fact>
    Public Sub IfRunsItsActionsOnlyWhenTheConditionHolds()
        Dim engine As New EngineContext
        ' @n is 3, so the first condition (3 > 2) holds and the second (3 <= 2) does not. Only
        ' 'big' is echoed, and the second IF logs ConditionNotMet.
        engine.AddVariables("@n", ExpressionNode.FromValue(3))
        Dim job = Run("JOB (IF (SHELL COMMAND (EXECUTABLE '/bin/echo' ARGUMENTS ('big'))) (CONDITION '@n > 2'), " &
                      "IF (SHELL COMMAND (EXECUTABLE '/bin/echo' ARGUMENTS ('small'))) (CONDITION '@n <= 2'))", engine)

        Assert.Equal(ActionStatus.Correct, job.Status)
        Assert.Contains("big", engine.Log)
        Assert.DoesNotContain("small", engine.Log)
        Assert.Contains(Literals.ConditionNotMet, engine.Log)
    End Sub

    ''' <summary>
    ''' Each call gets a fresh SQLite file in its own folder, reached through the SQLite3 ODBC
    ''' driver, so loops query a real connection with no shared state.
    ''' </summary>
    Private Function SqliteEngine() As EngineContext
        Dim db = Path.Combine(NewFolder().FullName, "loop.db")
        Return New EngineContext With {
            .Connection = New DatasourceGeneric With {.ConnectionString = $"Driver={{SQLite3}};Database={db}"}
        }
    End Function

    ''' <summary>
    ''' Two rows, so a loop over this query runs its actions twice.
    ''' </summary>
    Private Const Cities = "SELECT 'Lyon' AS city UNION ALL SELECT 'Porto' AS city"

    <Fact>
    Public Sub ForEachRunsItsActionsOncePerRowWithTheRowAsVariables()
        Dim engine = SqliteEngine()
        ' Each row's city column becomes @city, which START passes as parameter city. The log
        ' shows it as '/city:Lyon', then '/city:Porto'.
        Dim loopAction As New ForEachAction With {
            .Items = Cities.ToSydadexConsulta(),
            .Actions = {New StartAction With {.Filename = New FileInfo("/bin/echo"), .Params = {New SqlVariable("city", "@city".ToExpression())}}}
        }
        engine.Execute(loopAction)

        Assert.Equal(ActionStatus.Correct, loopAction.Status)
        Assert.Contains("/city:Lyon", engine.Log)
        Assert.Contains("/city:Porto", engine.Log)
        ' The loop logs how many rows its query returned: 2 here.
        Assert.Contains(String.Format(Literals.RowsHaveBeenObtainedParameter, 2), engine.Log)
    End Sub

    <Fact>
    Public Sub AForEachJobIsReadBackFromTheSdlItIsWrittenAs()
        Dim loopAction As New ForEachAction With {
            .Items = Cities.ToSydadexConsulta(),
            .Actions = {New StartAction With {.Filename = New FileInfo("/bin/echo"), .Params = {New SqlVariable("city", "@city".ToExpression())}}}
        }
        Dim engine = SqliteEngine()
        ' The loop is written to SDL and run from what reading it back gives, on a fresh SQLite
        ' engine.
        Dim again = Run(loopAction.SydadexSerialize(), engine)

        Assert.Equal(ActionStatus.Correct, again.Status)
        Assert.Contains("/city:Porto", engine.Log)
    End Sub

    ' ---- process, file and site actions ----

    <Fact>
    Public Sub ActionsMissingAPartFailWithTheirOwnMessage()
        Dim folder = NewFolder()
        ' Each pair is an action missing something it needs and a text its failure must contain.
        ' The missing zip and the missing program are named by their paths; a parameter name with
        ' a space, a missing condition, missing loop items and a missing output each have their
        ' own literal.
        Dim cases As New List(Of Tuple(Of EngineAction, String)) From {
            Tuple.Create(Of EngineAction, String)(New IfAction With {.Actions = {}}, Literals.NullConditionExceptionMessage),
            Tuple.Create(Of EngineAction, String)(New ForEachAction With {.Actions = {}}, Literals.NullForEachItemsExceptionMessage),
            Tuple.Create(Of EngineAction, String)(New UnzipToAction With {.Source = New FileInfo(Path.Combine(folder.FullName, "a.zip"))}, Path.Combine(folder.FullName, "a.zip")),
            Tuple.Create(Of EngineAction, String)(New ShellCommandAction With {.Executable = New FileInfo("/no/such/tool")}, "/no/such/tool"),
            Tuple.Create(Of EngineAction, String)(New StartAction With {.Filename = New FileInfo("/bin/echo"), .Params = {New SqlVariable("two words", "1".ToExpression())}}, Literals.ParameterNameWithSpacesExceptionMessage),
            Tuple.Create(Of EngineAction, String)(New NiceMarkdownTransformAction("# x", Nothing), Literals.TheDestinationFileOutputMustBeDefined),
            Tuple.Create(Of EngineAction, String)(New ExportDataSetAction(), Literals.TheDestinationFileOutputMustBeDefined)
        }
        For Each c In cases
            ' A new engine for each case, so each log holds only that case's messages.
            Dim engine As New EngineContext
            Assert.ThrowsAny(Of Exception)(Sub() engine.Execute(c.Item1))
            Assert.Equal(ActionStatus.Error, c.Item1.Status)
            Assert.Contains(c.Item2, c.Item1.ExceptionMessage)
            ' The text must appear both in the action's exception message and in the engine log.
            Assert.Contains(c.Item2, engine.Log)
        Next
    End Sub

    <Fact>
    Public Sub ACmdStatementRunsTheProgramFoundInThePathWithItsArguments()
        Dim cmd = New CmdAction(DirectCast("CMD sh -c 'echo one; echo two'".ToInstructions().Single(), CmdStatement))
        ' CMD looks the bare program name up in the PATH and keeps a full path whose file name is
        ' sh.
        Assert.Equal("sh", Path.GetFileName(cmd.File.FullName))
        Dim engine As New EngineContext
        engine.Execute(cmd)

        Assert.Equal(ActionStatus.Correct, cmd.Status)
        ' Each output line becomes a message on the action's own logger. Trimming drops line-end
        ' characters before comparing.
        Dim lines = cmd.Logger.Messages.Select(Function(m) m.Text.Trim()).ToList()
        Assert.Contains("one", lines)
        Assert.Contains("two", lines)
    End Sub

    <Fact>
    Public Sub AProgramWritingMuchOnStandardErrorFailsInsteadOfHanging()
        Dim script = New FileInfo(Path.Combine(NewFolder().FullName, "noisy.sh"))
        ' Writes 300000 'e' bytes to standard error, then 300000 'o' bytes to standard output. A
        ' run that drained only standard output would block once the error pipe filled.
        File.WriteAllText(script.FullName, "#!/bin/sh" & vbLf & "head -c 300000 /dev/zero | tr '\000' e >&2" & vbLf & "head -c 300000 /dev/zero | tr '\000' o" & vbLf)
        ' The script file has to be executable for START to run it directly.
        File.SetUnixFileMode(script.FullName, UnixFileMode.UserRead Or UnixFileMode.UserWrite Or UnixFileMode.UserExecute)
        Dim start As New StartAction With {.Filename = script}
        Dim engine As New EngineContext

        Dim run = Task.Run(Sub() engine.Execute(start))
        ' WaitAny returns 0 when the task ends within 20000 ms and -1 when it times out, so -1
        ' means the action hung.
        Assert.True(CBool(Task.WaitAny({run}, 20000) = 0), "the action hangs")
        Assert.Equal(ActionStatus.Error, start.Status)
        ' The failure message starts with the error output, a run of 'e' characters.
        Assert.StartsWith("eeee", start.ExceptionMessage)
    End Sub

    <Fact>
    Public Sub AnUnexpectedExitCodeIsLoggedAsAnErrorWithoutFailingTheCommand()
        Dim engine As New EngineContext
        ' sh prints a line and then exits with code 3.
        Dim cmd As New ShellCommandAction With {.Executable = New FileInfo("/bin/sh"), .Arguments = {"-c", """echo partial; exit 3"""}}
        engine.Execute(cmd)
        Assert.Equal(ActionStatus.Correct, cmd.Status)
        Assert.Contains("partial", engine.Log)
        Assert.Contains("Process exit code: 3", engine.Log)
        ' The command stays Correct. The exit code and a message in Error style are still logged
        ' on its logger.
        Assert.Contains(cmd.Logger.Messages, Function(m) m.Text = Literals.ExecutionCompleteWithUnexpectedExitCode AndAlso m.TextStyle = MessageStyleEnum.Error)
    End Sub

    <Fact>
    Public Sub ZipAndUnzipActionsGiveBackTheSameFile()
        Dim folder = NewFolder()
        Dim source = New FileInfo(Path.Combine(folder.FullName, "data.csv"))
        File.WriteAllText(source.FullName, "id;name" & vbLf & "1;Ana")
        ' The 'out' folder does not exist yet, so ZipToAction must create it.
        Dim zip = New FileInfo(Path.Combine(folder.FullName, "out", "data.zip"))
        Dim target = New DirectoryInfo(Path.Combine(folder.FullName, "unzipped"))
        Dim engine As New EngineContext

        engine.Execute(New ZipToAction With {.Source = source, .Target = zip})
        engine.Execute(New UnzipToAction With {.Source = New FileInfo(zip.FullName), .Target = target})

        Assert.Equal(File.ReadAllText(source.FullName), File.ReadAllText(Path.Combine(target.FullName, "data.csv")))

        ' A target that is no zip is refused and kept.
        Assert.ThrowsAny(Of SydadexException)(Sub() engine.Execute(New ZipToAction With {.Source = zip, .Target = source}))
        Assert.True(File.Exists(source.FullName))
    End Sub

    <Fact>
    Public Sub MarkdownBecomesAnHtmlFile()
        Dim output = New FileInfo(Path.Combine(NewFolder().FullName, "site", "index.html"))
        ' The converter is 003's, found by the locator.
        Assert.IsType(Of DralaZa.MarkdownConverter)(Statics.MarkdownConverter)
        ' The output's 'site' folder does not exist yet either; the action writes the HTML there.
        Dim engine As New EngineContext With {.MarkdownOptions = New MarkdownOptions}
        engine.Execute(New NiceMarkdownTransformAction("# Release notes" & vbLf & vbLf & "Some *new* things.", output))

        Dim html = File.ReadAllText(output.FullName)
        Assert.Contains("Release notes", html)
        Assert.Contains("<h1", html)
        Assert.Contains("<em>new</em>", html)
    End Sub

    ' ---- SQL Server administration, as the T-SQL it sends ----

    <Fact>
    Public Sub CreateAndDropDatabaseAndIndexActionsGiveTheirStatements()
        Dim create = String.Join(vbLf, New CreateDatabaseAction("Sales 2026").SydadexSql.Transpile())
        ' The transpiled SQL checks that the database is missing before creating it. CRs are
        ' removed so the comparison does not depend on line endings.
        Assert.Equal("IF DB_ID(N'Sales 2026') IS NULL" & vbLf & "CREATE DATABASE [Sales 2026]", create.Replace(vbCr, "").Trim())

        Assert.Equal("DROP DATABASE [Sales 2026]", New DropDatabaseAction("Sales 2026").DropSql())
        Assert.Equal("IF SCHEMA_ID(N'stage 1') IS NULL EXEC(N'CREATE SCHEMA [stage 1]')",
                     String.Join(vbLf, New CreateSchemaIfNotExists("stage 1").ToString().Transpile()).Trim())

        ' True asks for a unique index on the column with a space in its name.
        Dim index = New CreateTableIndexAction("dwh.Customers".ToIdentifier(), "Tax Id", True).CreateSentence()
        Assert.Contains("CREATE UNIQUE INDEX", index)
        Assert.Contains("[Tax Id]", index)
        Dim tsql = String.Join(vbLf, index.Transpile())
        ' The index name is built from IX_, the table name and the column: for dwh.Customers and
        ' 'Tax Id' that gives [IX_Customers_Tax Id], bracketed because of the space.
        Assert.Contains("CREATE UNIQUE INDEX [IX_Customers_Tax Id] ON ", tsql)
        Assert.EndsWith("ON [dwh].[Customers]([Tax Id])", tsql.TrimEnd())
    End Sub

    <Fact>
    Public Sub AnIndexIsDroppedAsAnIndexOrAsItsConstraint()
        Dim plain = New TableIndex With {.Name = "IX Name", .Column = "Name", .ColumnsCount = 1}
        Dim primary = New TableIndex With {.Name = "PK_Customers", .ConstraintName = "PK_Customers", .IsPrimary = True}

        Dim dropIndex = plain.DropAction("dwh.Customers")
        ' The primary key has a constraint name, so it is dropped through ALTER TABLE. The plain
        ' index is dropped with DROP INDEX.
        Dim dropPrimary = primary.DropAction("dwh.Customers")

        Assert.IsType(Of DropTableIndexAction)(dropIndex)
        Assert.Equal("DROP INDEX [IX Name] ON [dwh].[Customers]", String.Join(vbLf, dropIndex.ToString().Transpile()).Trim())
        Assert.IsType(Of DropTableConstraintAction)(dropPrimary)
        Assert.Equal("ALTER TABLE [dwh].[Customers] DROP CONSTRAINT PK_Customers", String.Join(vbLf, dropPrimary.ToString().Transpile()).Trim())
    End Sub

    <Fact>
    Public Sub RestoreFindsTheNewestBackupTheBackupJobNamedAndUnzipsIt()
        Dim folder = NewFolder()
        ' GetFilename names a backup from the folder, the database, the day and the extension.
        ' This one is a .bak from three days ago.
        Dim older = BackupDatabaseAction.GetFilename(folder, "Sales", Date.Today.AddDays(-3), "bak")
        File.WriteAllText(older.FullName, "old")
        Dim bak = New FileInfo(Path.Combine(NewFolder().FullName, "Sales.bak"))
        File.WriteAllText(bak.FullName, "newest backup")
        Dim newest = BackupDatabaseAction.GetFilename(folder, "Sales", Date.Today.AddDays(-1), "zip")
        ' The newest backup, from yesterday, is a zip of a file named Sales.bak. Restore has to
        ' pick by date and unzip it, and the unzipped copy is named 'Sales (unzipped).bak'.
        bak.ZipTo(newest)

        Dim restore As New RestoreDatabaseWithReplaceAction With {.Source = New RestoreSource(folder), .SourceDatabaseName = "Sales"}
        Dim found = restore.GetDatabaseBakFile(New EngineContext)

        Assert.Equal("Sales (unzipped).bak", found.Name)
        Assert.Equal("newest backup", File.ReadAllText(found.FullName))

        Dim none As New RestoreDatabaseWithReplaceAction With {.Source = New RestoreSource(folder), .SourceDatabaseName = "Stock"}
        Dim ex = Assert.ThrowsAny(Of SydadexException)(Function() none.GetDatabaseBakFile(New EngineContext))
        ' The folder holds no backup of Stock, and the error names the folder that was searched.
        Assert.Contains(folder.FullName, ex.Message)
    End Sub

    <Fact>
    Public Sub BackupRotationDeletesTheBackupsOutsideTheScheme()
        Dim folder = NewFolder()
        ' The rotation keeps two daily backups and one weekly backup, applied to ten backups made
        ' on the ten days ending today.
        Dim backup As New BackupAction With {.OutDirectory = folder, .ZipFiles = False, .Rotation = New RotationDefinition With {.Daily = 2, .Weekly = 1}}
        Dim days = Enumerable.Range(0, 10).Select(Function(i) Date.Today.AddDays(-i)).ToList()
        For Each d In days
            File.WriteAllText(BackupDatabaseAction.GetFilename(folder, "Sales", d, "bak").FullName, "bak")
        Next
        ' Ten consecutive days always include a Sunday, so First finds one.
        Dim sunday = days.First(Function(d) d.DayOfWeek = DayOfWeek.Sunday)

        Dim action As New BackupDatabaseAction(backup, "Sales")
        action.Purgue(New EngineContext)

        Dim kept = days.Where(Function(d) BackupDatabaseAction.GetFilename(folder, "Sales", d, "bak").Exists).ToList()
        ' Kept: today and yesterday for the two daily slots, plus the Sunday for the weekly slot.
        ' Distinct covers the Sunday being today or yesterday.
        Assert.Equal({Date.Today, Date.Today.AddDays(-1), sunday}.Distinct().OrderByDescending(Function(d) d), kept)
    End Sub

    ' ---- command-line tool base ----

    Public Class ToolProgram
        Inherits ConsoleProgram

        ''' <summary>
        ''' Shared, so the test can read what the command received once Execute returns.
        ''' </summary>
        Public Shared Greeted As String

        <Description("Greets someone")>
        Public Sub Greet(name As String, Optional punctuation As String = "!")
            Greeted = name & punctuation
        End Sub

        <Description("Always fails")>
        Public Sub Fail()
            Throw New SydadexException("failed on purpose")
        End Sub

        ''' <summary>
        ''' The ConsoleProgram attribute makes 'db' hand the rest of the arguments to
        ''' DatabaseProgram, so this method's body stays empty.
        ''' </summary>
        <Description("Database commands"), ConsoleProgram(GetType(DatabaseProgram))>
        Public Sub Db()
        End Sub
    End Class

    Public Class DatabaseProgram
        Inherits ConsoleProgram

        Public Shared Dropped As String

        <Description("Drops a database")>
        Public Sub Drop(database As String)
            Dropped = database
        End Sub
    End Class

    <Fact>
    Public Sub ConsoleProgramRunsTheMethodTheFirstArgumentNames()
        Dim tool As New ToolProgram
        ' Execute returns 0 when the named method runs. It returns 1 when the method throws or no
        ' command has that name.
        Assert.Equal(0, tool.Execute({"greet", "Ana", "?"}))
        Assert.Equal("Ana?", ToolProgram.Greeted)
        Assert.Equal(1, tool.Execute({"fail"}))
        Assert.Equal(1, tool.Execute({"nosuchcommand"}))
        Assert.Contains("greet <name> <punctuation*>", tool.HelpText())

        ' A command marked with a nested program passes the rest of the line to it.
        Assert.Equal(0, tool.Execute({"db", "drop", "Sales"}))
        Assert.Equal("Sales", DatabaseProgram.Dropped)
    End Sub

    <Fact>
    Public Sub AToolsUpdateCheckWithTheAuditServerUnreachableGoesOn()
        ' A console tool installed with its UPDATES (immediate NuGet updates) beside it.
        Dim updates = New FileInfo(Path.Combine(EntryAssembly.Directory.FullName, UpdateInfo.Filename))
        ' The file must not exist beforehand, so no real one is overwritten. Finally deletes it.
        Assert.False(updates.Exists)
        File.WriteAllText(updates.FullName, "RELEASE NAME 'SydadexEtl' VERSION '1.0.0.0' RELEASE MODE Nuget IMMEDIATE UPDATE TRUE")
        Try
            Assert.True(EntryAssembly.LocalUpdateInfo.ImmediateUpdate)
            Dim tool As New ToolProgram
            ' The test passes when TryUpdate returns without throwing even though the audit server
            ' cannot be reached.
            tool.TryUpdate()
        Finally
            updates.Delete()
        End Try
    End Sub

    ' ---- configuration, recent files and history ----

    Private Shared Sub KeepingFile(file As FileInfo, body As Action)
        ' Keeps the file's bytes. Afterwards they are written back or, when there was no file,
        ' whatever the body created is deleted.
        Dim before = If(file.Exists, IO.File.ReadAllBytes(file.FullName), Nothing)
        Try
            body()
        Finally
            If before IsNot Nothing Then
                IO.File.WriteAllBytes(file.FullName, before)
            ElseIf IO.File.Exists(file.FullName) Then
                IO.File.Delete(file.FullName)
            End If
        End Try
    End Sub

    <Fact>
    Public Sub HistoryIsSavedAndReadBack()
        ' Nested, so the current-version file and the history file are both put back.
        KeepingFile(Files.CurrentVersion, Sub() KeepingFile(Files.HistoryData,
            Sub()
                Dim h = History.Read()
                h.StartupsCount = 41
                h.LastStartupDate = New Date(2026, 3, 4, 5, 6, 7)
                Dim current = h.CurrentVersion
                ' Save writes the history, and the next Read must return the count and date set
                ' above.
                h.Save()

                Dim again = History.Read()
                Assert.Equal(41, again.StartupsCount)
                Assert.Equal(New Date(2026, 3, 4, 5, 6, 7), again.LastStartupDate)
                Assert.True(again.InstalledVersions.Any(Function(v) v.IsCurrent()))

                ' A damaged history starts a new one instead of stopping the program.
                File.WriteAllText(Files.HistoryData.FullName, "HISTORY ((( not sdl")
                Dim fresh = History.Read()
                Assert.Equal(0, fresh.StartupsCount)
                ' A fresh history takes its first startup date from now, within a minute.
                Assert.True(Date.Now.Subtract(fresh.FirstStartupDate).TotalMinutes < 1)
            End Sub))
    End Sub

    <Fact>
    Public Sub TheLanguageSettingIsSavedAndReadBack()
        Dim file = Files.CommonConfiguration
        ' The same snapshot and restore as KeepingFile, done inline because the UI culture must be
        ' restored as well.
        Dim before = If(file.Exists, IO.File.ReadAllBytes(file.FullName), Nothing)
        Dim culture = Globalization.CultureInfo.CurrentUICulture
        Try
            Config.Common.Language = Languages.Spanish
            Config.Common.Save()
            Config.Reload()
            Assert.Equal(Languages.Spanish, Config.Common.Language)
            ' CultureInfo's Language gives French for fr-FR.
            Assert.Equal(Languages.French, New Globalization.CultureInfo("fr-FR").Language)
        Finally
            If before IsNot Nothing Then IO.File.WriteAllBytes(file.FullName, before) Else IO.File.Delete(file.FullName)
            Config.Reload()
            ' Setting the language also changes the UI culture, as the localisation test shows, so
            ' the old culture is restored.
            Globalization.CultureInfo.CurrentUICulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub CommonConfigurationIsSavedAndReadBack()
        KeepingFile(Files.CommonConfiguration,
            Sub()
                Dim saved As New CommonConfiguration With {.DefaultScanner = "scanner-7", .AutoUpdate = False}
                saved.AddConnection(New DatasourceGeneric With {.Name = "Local", .ConnectionString = "Driver={SQLite3};Database=/tmp/x.db"})
                ValmeZo.Config.Reload()
                Try
                    Assert.Equal("scanner-7", ValmeZo.Config.Common.DefaultScanner)
                    Assert.False(ValmeZo.Config.Common.AutoUpdate)
                    Assert.Equal("Local", ValmeZo.Config.Common.Connections.Single().Name)

                    ' A damaged configuration file gives the defaults.
                    File.WriteAllText(Files.CommonConfiguration.FullName, "NOT ((( SDL")
                    ValmeZo.Config.Reload()
                    ' A damaged file falls back to defaults: AutoUpdate on and no connections.
                    Assert.True(ValmeZo.Config.Common.AutoUpdate)
                    Assert.Empty(ValmeZo.Config.Common.Connections)
                Finally
                    ValmeZo.Config.Reload()
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub RecentFilesKeepPinnedFirstThenNewestAndSurviveSdl()
        Dim older As New RecentCatalog With {.Location = "/data/old.cat".ToFileLocation(), .Date = New Date(2026, 1, 1)}
        Dim newer As New RecentCatalog With {.Location = "/data/new.cat".ToFileLocation(), .Date = New Date(2026, 2, 1)}
        Dim pinned As New RecentCatalog With {.Location = "/data/pinned.cat".ToFileLocation(), .Date = New Date(2025, 1, 1), .Pinned = True}
        ' The collection orders pinned items first, then the rest by date, newest first. Pinned
        ' comes first despite its older date.
        Dim list As New RecentFileCollection(Of RecentCatalog)({older, newer, pinned})

        Dim text = list.SydadexSerialize()
        Dim back = New RecentFileCollection(Of RecentCatalog)(text.SydadexDeserialize(Of IEnumerable(Of RecentCatalog))())

        Assert.Equal({"pinned.cat", "new.cat", "old.cat"}, back.Select(Function(r) Path.GetFileName(r.Location.Localizator)).ToArray())
        older.Date = New Date(2026, 3, 1)
        ' After older's date moves past newer's, the live list shows old.cat before new.cat
        ' without any other call.
        Assert.Equal({"pinned.cat", "old.cat", "new.cat"}, list.Select(Function(r) Path.GetFileName(r.Location.Localizator)).ToArray())
        ' Pinning an item again leaves it once in the pinned list, and clearing the list empties both segments.
        pinned.Pinned = True
        ' The item is already pinned, and setting it again still leaves one entry.
        Assert.Equal({"pinned.cat"}, list.PinnedCollection.Select(Function(r) Path.GetFileName(r.Location.Localizator)).ToArray())
        list.Clear()
        Assert.Empty(list.UnpinnedCollection)
    End Sub

    ' ---- localisation ----

    <Fact>
    Public Sub ALanguageSwitchReachesTheThreadAndLiterals()
        Dim before = Threading.Thread.CurrentThread.CurrentUICulture
        Try
            ' Creating a configuration with a language already switches the thread's UI culture to
            ' es.
            Dim config As New CommonConfiguration With {.Language = Languages.Spanish}
            Assert.Equal("es", Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName)
            ' Without a Spanish satellite, Literals falls back to the neutral texts.
            Assert.Equal("Table: dwh.DimDates", String.Format(Literals.TableColonParameterDotParameter, "dwh", "DimDates"))
            config.Language = Languages.English
            Assert.Equal("en", Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName)
        Finally
            Threading.Thread.CurrentThread.CurrentUICulture = before
        End Try
    End Sub

    ' ---- Calendas, audit and updates against nothing ----

    <Fact>
    Public Sub AJobWhoseCalendasIsUnreachableStillRunsAndLogsTheFailure()
        Dim engine As New EngineContext
        ' CALENDAS ID and TOKEN make the job report to Calendas, which points at nothing. The work
        ' still runs and the job stays Correct.
        Dim job = Run("JOB (SHELL COMMAND (EXECUTABLE '/bin/echo' ARGUMENTS ('work done'))) NAME 'Published' CALENDAS ID 'proj-1' CALENDAS TOKEN 'tkn'", engine)

        Assert.Equal(ActionStatus.Correct, job.Status)
        Assert.Contains("work done", engine.Log)
        Dim final = DirectCast(job, JobAction).FinalAction
        ' The reporting failure shows up as an action in error inside the job's closing steps.
        Assert.Contains(final.AllActions, Function(a) a.IsError)
    End Sub

    <Fact>
    Public Sub AuditAndUpdateChecksAgainstNothingGiveNothing()
        ' With nothing listening, each audit and update lookup returns Nothing instead of
        ' throwing.
        Assert.Null(Audit.GetAuditReleaseVersion("sydadex-etl", "1.2.3"))
        Assert.Null(Audit.GetLastReleaseItemFromDatabase("sydadex-etl"))
        Assert.Null(UpdatesWeb.GetLastVersionTxt("sydadex-etl"))
        Assert.Null(UpdatesWeb.GetLastReleaseItem("sydadex-etl"))
    End Sub

End Class

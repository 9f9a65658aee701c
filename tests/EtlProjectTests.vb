Imports System.IO
Imports ValmeZo
Imports Sydadex.Sql
Imports Sydadex.Etl

''' <summary>
''' The jobs of the ETL program, run through the project model the way its screens call it: a
''' project made from the default template in a new folder, opened again from disk.
''' </summary>
Public Class EtlProjectTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance of the class for each test, so each test has its own
    ''' TestProjects, and Dispose below releases it when that test ends.
    ''' </summary>
    Private ReadOnly Projects As New TestProjects

    ''' <summary>
    ''' xUnit calls this after each test method that ran on this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Projects.Dispose()
    End Sub


    ''' <summary>
    ''' The T-SQL the leaves of an action tree send, in the order the tree runs them: each leaf
    ''' executes one statement through a SydadexSqlExecutionRequest.
    ''' </summary>
    Private Shared Iterator Function SentSql(action As EngineAction, context As EngineContext) As IEnumerable(Of String)
        ' The sub-actions are materialized once, so the leaf check and the recursion below walk
        ' the same list instead of enumerating SubActions twice.
        Dim children = action.SubActions.ToList
        ' An action with no sub-actions is a leaf and is read as holding one statement.
        If children.Count = 0 Then
            ' CObj makes the Instruction lookup late-bound, so any leaf type that has an
            ' Instruction member is read without a cast to its concrete class.
            Dim statement As IStatement = CObj(action).Instruction
            ' The request is only built here to read its SQL, and Execute is never called on it.
            Yield New SydadexSqlExecutionRequest(statement, context).SQL
        End If
        ' The walk is depth-first with children in list order, and a node with children yields
        ' none of its own text, so a tree of N leaves gives N strings.
        For Each child In children
            For Each statementSql As String In SentSql(child, context)
                Yield statementSql
            Next
        Next
    End Function

    ''' <summary>
    ''' The T-SQL an action sends when the project's engine runs it on a source no driver reaches:
    ''' the request is recorded before the connection fails.
    ''' </summary>
    Private Shared Function SentBy(action As EngineAction, p As Proyecto) As String
        ' The connection string names a driver that does not exist, so the context built on it
        ' fails as soon as it tries to connect.
        Dim context = p.CreateEngineContext(New DatasourceGeneric With {.ConnectionString = "Driver={No such driver}"})
        ' ThrowsAny accepts any exception type, subclasses included, because only the recorded
        ' request is checked afterwards.
        Assert.ThrowsAny(Of Exception)(Sub() context.Execute(action))
        ' Assert.Single checks that exactly one request was recorded before the failure and
        ' returns it, so none or two fail the test here.
        Return Assert.Single(action.AllSydadexSqlRequests).SQL
    End Function

    ''' <summary>
    ''' This is two batches split by GO: a view, then a procedure whose LOAD reads that view. Added
    ''' as Procedures/dwh.LoadCustomers.sql, it gives the project one view, one more procedure and
    ''' the [dwh].[Customers] load.
    ''' </summary>
    Private Const CustomersFile As String =
        "CREATE VIEW staging.ActiveCustomers AS SELECT Id, Name FROM staging.Customers WHERE Active = 1;" & vbLf &
        "GO" & vbLf &
        "CREATE PROCEDURE dwh.LoadCustomers AS" & vbLf &
        "LOAD INTO dwh.Customers KEY (Id) SELECT Id, Name FROM staging.ActiveCustomers;"

    <Fact>
    Public Sub CreateProjectWritesTheTemplateAndOpensAgain()
        Dim dir = Projects.NewFolder()
        ' With copyDemoProject off, the file checks below see only what the template writes.
        Proyecto.CreateProject(dir, Nothing, copyDemoProject:=False)
        Assert.True(Proyecto.ExisteProyectoEn(dir))
        Assert.True(File.Exists(Path.Combine(dir.FullName, "Tables", "audit.Logs.sql")))
        Assert.True(File.Exists(Path.Combine(dir.FullName, "Jobs", "Load.job")))

        ' The project is opened again from the folder, so the values below come from what was
        ' written to disk.
        Dim opened = Projects.Open(dir)
        ' The stored name is relative to the project folder and uses a backslash separator.
        Assert.Equal("Procedures\Strategies.sql", opened.StrategiesFileName)
        Assert.True(opened.StrategiesFile.Exists)
        Assert.Equal("InsertDate", opened.EtlOptions.InsertedDateColumnName)
    End Sub

    <Fact>
    Public Sub OpenedProjectListsTablesViewsProceduresLoadsAndFiles()
        ' Each key is a path relative to the project folder and each value is the text written
        ' there, on top of the template.
        Dim p = Projects.DefaultProject(New Dictionary(Of String, String) From {{"Procedures/dwh.LoadCustomers.sql", CustomersFile}})

        ' Names come back schema-qualified and bracketed. In the sort, 'C' (0x43) and 'T' (0x54)
        ' come before ']' (0x5D), so [audit].[LogStatements] precedes [audit].[Logs] and
        ' [dwh].[LoadCustomers] precedes [dwh].[Load].
        Assert.Equal({"[audit].[LogStatements]", "[audit].[Logs]", "[dwh].[DimDates]"},
                     p.Tablas.Select(Function(t) t.Name).OrderBy(Function(n) n, StringComparer.OrdinalIgnoreCase))
        Assert.Equal({"[dbo].[Initialization]", "[dwh].[LoadCustomers]", "[dwh].[Load]"},
                     p.Procedimientos.Select(Function(x) x.Name).OrderBy(Function(n) n, StringComparer.OrdinalIgnoreCase))
        Assert.Equal("[staging].[ActiveCustomers]", Assert.Single(p.Vistas).Name)
        ' Loads are the LOAD targets: the template's [dwh].[DimDates] and [dwh].[Customers] from
        ' the added file.
        Assert.Equal({"[dwh].[Customers]", "[dwh].[DimDates]"}, p.Loads.Select(Function(l) l.Name).OrderBy(Function(n) n))
        ' Buscar takes one name and returns an object of the kind that declares it: a Tabla for a
        ' table, a Procedimiento for a procedure.
        Assert.IsType(Of Tabla)(p.Buscar("[dwh].[DimDates]"))
        Assert.IsType(Of Procedimiento)(p.Buscar("[dwh].[Load]"))

        ' Backslashes are turned into slashes, so the comparisons below hold whichever separator
        ' FilePath uses.
        Dim files = p.SydadexFiles.Select(Function(f) f.FilePath.Replace("\"c, "/"c)).ToList
        Assert.Equal(9, files.Count)
        Assert.Contains("Procedures/Strategies.sql", files)
        Assert.Contains("Jobs/Load.job", files)
        ' FileInfo does not override Equals, so two FileInfo objects for one file differ unless
        ' compared by FullName through FileComparer.
        Assert.DoesNotContain(p.StrategiesFile, p.DeployFiles, New FileComparer)
        ' Three of the nine files are not deployed, and the strategies file is one of them.
        Assert.Equal(6, p.DeployFiles.Count)
    End Sub

    ''' <summary>
    ''' Compares FileInfo objects by their FullName string. The hash uses the same string, so equal
    ''' files hash alike in sets and lookups.
    ''' </summary>
    Private Class FileComparer
        Implements IEqualityComparer(Of FileInfo)
        Public Overloads Function Equals(x As FileInfo, y As FileInfo) As Boolean Implements IEqualityComparer(Of FileInfo).Equals
            Return x.FullName = y.FullName
        End Function
        Public Overloads Function GetHashCode(obj As FileInfo) As Integer Implements IEqualityComparer(Of FileInfo).GetHashCode
            Return obj.FullName.GetHashCode
        End Function
    End Class

    <Fact>
    Public Sub TranspileAppliesTheLoadKindOfTheSchemaRule()
        Dim p = Projects.DefaultProject()
        ' The result is a sequence of statements, joined with line feeds so each substring check
        ' spans all of them.
        Dim sql = String.Join(vbLf, p.Transpile(
            "CREATE PROCEDURE dwh.LoadCustomers AS" & vbLf &
            "LOAD INTO dwh.Customers KEY (Id) SELECT Id, Name FROM staging.Customers;", True, Nothing))
        ' With the template's strategies, a LOAD into the dwh schema becomes a MERGE on the
        ' bracketed target.
        Assert.Contains("MERGE [dwh].[Customers]", sql)
        ' The source query is copied as written, unbracketed.
        Assert.Contains("FROM staging.Customers", sql)
        ' The project's ETL options: rows gone from the source are marked, not deleted.
        Assert.Contains("THEN UPDATE SET t.[DeleteDate] = getdate()", sql)
        ' There is no OBJECT_ID guard here: without an IF NOT EXISTS strategy the load does not
        ' create its table, unlike the strategies test further down.
        Assert.DoesNotContain("OBJECT_ID", sql)
    End Sub

    <Fact>
    Public Sub DeployProjectSendsSchemasThenTablesThenProceduresAndCanBeRunAgain()
        Dim p = Projects.DefaultProject()
        ' The whole deploy tree is flattened, through the project's own context, to the statements
        ' its leaves send, in run order.
        Dim sent = SentSql(New DeployProjectAction(p), p.EngineContext).ToList

        ' Statements are classed by substring: one containing CREATE TABLE counts as a table, one
        ' containing PROCEDURE anywhere counts as a procedure.
        Dim tables = sent.FindAll(Function(s) s.Contains("CREATE TABLE"))
        Dim procedures = sent.FindAll(Function(s) s.Contains("PROCEDURE"))
        ' Three tables (audit.Logs, audit.LogStatements, dwh.DimDates) and two procedures
        ' (dbo.Initialization, dwh.Load) come from the template.
        Assert.Equal(3, tables.Count)
        Assert.Equal(2, procedures.Count)
        ' The schema guard must sit at an index from 0 up to just before the first table. IndexOf
        ' returns -1 when the exact text is absent, which falls outside the range.
        Assert.InRange(sent.IndexOf("IF SCHEMA_ID(N'dwh') IS NULL EXEC(N'CREATE SCHEMA dwh')"), 0, sent.IndexOf(tables(0)) - 1)
        ' Comparing the last table with the first procedure puts every table before every
        ' procedure.
        Assert.True(sent.IndexOf(tables.Last) < sent.IndexOf(procedures(0)))
        ' A project is deployed again and again: nothing sent fails on objects already there.
        Assert.All(tables, Sub(s) Assert.StartsWith("IF OBJECT_ID(N'", s))
        Assert.All(procedures, Sub(s) Assert.StartsWith("CREATE OR ALTER PROCEDURE", s))
    End Sub

    <Fact>
    Public Sub DeployFlowSendsTheProcedureAndTheOnesItCallsFirst()
        Dim p = Projects.DefaultProject()
        ' The name is given bracketed, the way Procedimientos lists it.
        Dim load = p.BuscarProcedimiento("[dwh].[Load]")
        ' Deploying one procedure also sends the procedures it calls.
        Dim sent = SentSql(New DeployProceduresAction(load), p.EngineContext).ToList

        ' There are exactly two statements, and the called procedure dbo.Initialization comes
        ' first.
        Assert.Equal(2, sent.Count)
        Assert.StartsWith("CREATE OR ALTER PROCEDURE dbo.Initialization", sent(0))
        Assert.StartsWith("CREATE OR ALTER PROCEDURE dwh.Load", sent(1))
        ' Running the procedure records one request before the unreachable source fails: an EXEC
        ' on the bracketed name.
        Assert.Equal("EXEC [dwh].[Load]", SentBy(New Sydadex.Etl.ExecuteProcedureAction(load), p))
    End Sub

    <Fact>
    Public Sub WorkflowFileNamingATableIsReadAndItsFlowDeployed()
        ' The workflow file under Jobs has one ExecuteTable item that names dwh.DimDates
        ' unbracketed.
        Dim p = Projects.DefaultProject(New Dictionary(Of String, String) From {
            {"Jobs/Dates.fw", "WORKFLOW ((WORKFLOW TYPE ExecuteTable TABLE 'dwh.DimDates')) NAME 'Dates'"}})
        Dim wf = Assert.Single(p.JobsDirectory.Combine("Dates.fw").TryGetWorkflows)
        ' The unbracketed name in the file comes back as the full name [dwh].[DimDates].
        Assert.Equal("[dwh].[DimDates]", Assert.Single(wf.WorkflowItems).Table.FullName)
        ' Serializing, reading back and serializing again gives the same text, so reading the file
        ' loses nothing.
        Assert.Equal(wf.SydadexSerialize, wf.SydadexSerialize.SydadexDeserialize(Of Workflow).SydadexSerialize)

        ' The table item brings no procedure of its own into the deploy; the one statement sent is
        ' dbo.Initialization.
        Dim sent = SentSql(New DeployProceduresAction(p, wf), p.EngineContext).ToList
        Assert.StartsWith("CREATE OR ALTER PROCEDURE dbo.Initialization", Assert.Single(sent))
    End Sub

    <Fact>
    Public Sub TableCommandsBuildTheirSql()
        Dim p = Projects.DefaultProject()
        ' The SQL helpers below are called on the table's MainIdentifier, not on the Tabla.
        Dim table = p.BuscarTabla("[dwh].[DimDates]").MainIdentifier
        Assert.Equal("SELECT * FROM [dwh].[DimDates]", table.SelectAllSql)
        ' The module form with Nothing as the second argument gives the same text as the extension
        ' call.
        Assert.Equal(table.SelectAllSql, ExtensionesDeIForeignKey.SelectAllSql(table, Nothing))
        Assert.Equal("SELECT TOP (1000) * FROM [dwh].[DimDates]", table.SelectTopSql(1000))
        Assert.Equal("SELECT COUNT(*) AS [Count] FROM [dwh].[DimDates]", table.SelectCountSql)
        ' Only the contained statement is checked, not the scripts' full text.
        Assert.Contains("DELETE FROM [dwh].[DimDates]", table.DeleteTableSql)
        Assert.Contains("TRUNCATE TABLE [dwh].[DimDates]", table.TruncateTableSql)
        ' The table's default load procedure runs as EXEC followed by the name exactly as
        ' DefaultLoadProcedureName gives it.
        Assert.Equal("EXEC " & table.DefaultLoadProcedureName, SentBy(New Sydadex.Etl.ExecuteProcedureAction(table.DefaultLoadProcedureName), p))

        Dim logs = table.LastLogsSql
        ' The name travels as the @Name parameter of sp_executesql, with its single quotes
        ' doubled.
        Assert.Contains($", N'@Name nvarchar(4000)', @Name = N'{table.DefaultLoadProcedureName.Replace("'", "''")}'", logs)
        ' The inner sp_executesql call sits inside the outer quoted N'...' text, so its own quotes
        ' are doubled once more.
        Assert.Contains("EXEC sp_executesql @Sql, N''@Name nvarchar(4000)'', @Name = @Name;", logs)
        ' LastLogsSql works on any string: O'Brien is written N'O''Brien'.
        Assert.Contains("N'O''Brien'", "O'Brien".LastLogsSql)
    End Sub

    <Fact>
    Public Sub EnvironmentsAreSavedWithTheProjectAndReadBack()
        Dim p = Projects.DefaultProject()
        ' The template has one environment and this adds a second; the returned object is the one
        ' whose flags are set below.
        Dim test = p.Entornos.NuevoEntorno(New Entorno With {
            .Name = "Test",
            .Datasource = New DatasourceSqlServer With {.Server = "testserver", .DatabaseName = "SydadexTest"},
            .Variables = New List(Of Replacement) From {New Replacement With {.Key = "Stage", .Value = "stg"}}})
        p.Entornos.First().IsDefault = True
        ' Setting IsDefault on one environment clears it on the others, so the first one loses it
        ' here.
        test.IsDefault = True
        Assert.False(p.Entornos.First().IsDefault)
        ' The active environment's datasource supplies replacements; ConnectionDatabaseName takes
        ' its DatabaseName.
        p.EntornoActivo = test
        Assert.Contains(p.ActiveReplacements, Function(r) r.Key = "ConnectionDatabaseName" AndAlso r.Value = "SydadexTest")
        ' Environments are written with the project and read back by the Open below.
        p.TrySave()

        Dim again = Projects.Open(p.Carpeta)
        Assert.Equal(2, again.Entornos.Count)
        ' Exactly one default survives the round trip: Test, the last one set.
        Dim read = again.Entornos.Single(Function(e) e.IsDefault)
        Assert.Equal("Test", read.Name)
        Assert.Equal("SydadexTest", CType(read.Datasource, DatasourceSqlServer).DatabaseName)
        Assert.Equal("stg", read.Variables.Single(Function(v) v.Key = "Stage").Value)
        ' A read environment points back to the same list instance the project holds.
        Assert.Same(again.Entornos, read.Entornos)

        ' Duplicar appends a copy at the end of the list, under a different name.
        again.Entornos.Duplicar(read)
        Dim copy = again.Entornos.Last
        Assert.NotEqual(read.Name, copy.Name)
        Assert.Equal("SydadexTest", CType(copy.Datasource, DatasourceSqlServer).DatabaseName)
        ' The copy's variables are separate objects, so changing one leaves the original's stg.
        copy.Variables.Single.Value = "other"
        Assert.Equal("stg", read.Variables.Single.Value)
        again.EntornoActivo = copy
        ' Deleting the active environment sets EntornoActivo to Nothing, and the list is back to
        ' the original plus Test.
        copy.EliminarEntorno()
        Assert.Null(again.EntornoActivo)
        Assert.Equal(2, again.Entornos.Count)
    End Sub

    <Fact>
    Public Sub ReplacementsComeFromTheGivenEnvironmentAndRunOnce()
        Dim p = Projects.DefaultProject()
        Dim test = p.Entornos.NuevoEntorno(New Entorno With {
            .Name = "Test",
            .Datasource = New DatasourceSqlServer With {.Server = "testserver", .DatabaseName = "SydadexTest"},
            .Variables = New List(Of Replacement) From {New Replacement With {.Key = "dwh", .Value = "dwh_test"}}})
        ' Replacements takes the environment as an argument, so its values are read without making
        ' it active.
        Assert.Contains(p.Replacements(test), Function(r) r.Key = "ConnectionDatabaseName" AndAlso r.Value = "SydadexTest")
        p.EntornoActivo = test
        ' The variable dwh → dwh_test is applied once: dwh.Sales becomes dwh_test.Sales, not
        ' dwh_test_test.Sales.
        Assert.Equal("SELECT Id FROM dwh_test.Sales", p.TratarCodigoSinDefiniciones("SELECT Id FROM dwh.Sales"))
    End Sub

    <Fact>
    Public Sub FilesAreExcludedIncludedAndDeleted()
        Dim p = Projects.DefaultProject()
        ' Single fails if no file, or more than one, has this name.
        Dim dimDates = p.SydadexFiles.Single(Function(f) f.FileInfo.Name = "dwh.DimDates.sql")
        ' Exclude drops the table from the open project at once and is stored, since a fresh Open
        ' also lacks it.
        dimDates.Exclude()
        Assert.Null(p.BuscarTabla("[dwh].[DimDates]"))
        Assert.Null(Projects.Open(p.Carpeta).BuscarTabla("[dwh].[DimDates]"))

        ' IncludeFile returns the file object used from here on, no longer excluded.
        Dim included = p.IncludeFile(dimDates.FileInfo)
        Assert.False(included.IsExcluded)
        Assert.NotNull(Projects.Open(p.Carpeta).BuscarTabla("[dwh].[DimDates]"))

        ' Delete removes the file from disk and the table from both the open project and a
        ' reopened one.
        included.Delete()
        Assert.False(File.Exists(included.FileInfo.FullName))
        Assert.Null(p.BuscarTabla("[dwh].[DimDates]"))
        Assert.Null(Projects.Open(p.Carpeta).BuscarTabla("[dwh].[DimDates]"))
    End Sub

    <Fact>
    Public Sub JobFileIsReadAndListsItsActions()
        Dim p = Projects.DefaultProject()
        ' The template holds exactly one job file.
        Dim jobFile = Assert.Single(p.JobFiles)
        ' The job is read as the base EngineAction, and IsType checks that it is a JobAction.
        Dim job = Assert.IsType(Of JobAction)(jobFile.TrySydadexDeserialize(Of EngineAction))
        Assert.Equal("Load", job.Name)
        ' Both namespaces define an ExecuteProcedureAction, so the ValmeZo one found in the job is
        ' named in full.
        Dim execute = Assert.IsType(Of ValmeZo.ExecuteProcedureAction)(Assert.Single(job.Actions))
        ' The job keeps the statement as written (EXECUTE dwh.Load), unlike the bracketed EXEC the
        ' Sydadex.Etl action sends.
        Assert.Equal("EXECUTE dwh.Load", execute.Code)
    End Sub

    <Fact>
    Public Sub SyntaxErrorIsReportedWithItsFile()
        ' This CREATE TABLE is cut off after its first column.
        Dim p = Projects.DefaultProject(New Dictionary(Of String, String) From {{"Tables/dwh.Broken.sql", "CREATE TABLE dwh.Broken (Id int,"}})
        Dim broken = p.SydadexFiles.Single(Function(f) f.FileInfo.Name = "dwh.Broken.sql")
        ' A file that does not parse yields no instructions, sets HasErrors and keeps a message in
        ' Error, and the project still opens.
        Assert.Empty(broken.Instrucciones)
        Assert.True(broken.HasErrors)
        Assert.False(String.IsNullOrEmpty(broken.Error))

        ' Building the deploy tree, before anything runs, throws, and the message names the file
        ' that does not parse.
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() New DeployProjectAction(p))
        Assert.Contains("dwh.Broken.sql", ex.Message)
    End Sub

    <Fact>
    Public Sub IfNotExistsStrategyMakesTheLoadCreateItsTable()
        ' This replaces the template's strategies: dwh loads as MERGE, and IF NOT EXISTS makes a
        ' load into dwh create its target.
        Dim p = Projects.DefaultProject(New Dictionary(Of String, String) From {
            {"Procedures/Strategies.sql", "IF SCHEMA dwh LOAD MERGE;" & vbLf & "IF NOT EXISTS dwh CREATE TABLE;"}})
        Dim sql = String.Join(vbLf, p.Transpile(
            "CREATE PROCEDURE dwh.LoadCustomers AS" & vbLf &
            "LOAD INTO dwh.Customers KEY (Id) SELECT Id, Name FROM staging.Customers;"))
        ' OBJECT_ID with N'U' looks for a user table; the guard runs SELECT TOP (0) of the source
        ' only when the target is absent.
        Dim create = sql.IndexOf("IF OBJECT_ID(N'[dwh].[Customers]', N'U') IS NULL SELECT TOP (0) s.*")
        ' The guard must come before the MERGE, and the lower bound 0 rules out -1, an absent
        ' guard.
        Assert.InRange(create, 0, sql.IndexOf("MERGE [dwh].[Customers]"))
    End Sub

    <Fact>
    Public Sub ReferencedTableIsDeployedBeforeTheTableReferencingIt()
        ' Customers is given first and references Regions, so the deploy has to reorder them.
        Dim p = Projects.DefaultProject(New Dictionary(Of String, String) From {
            {"Tables/dwh.Customers.sql", "CREATE TABLE dwh.Customers (Id int PRIMARY KEY, RegionId int REFERENCES dwh.Regions (Id));"},
            {"Tables/dwh.Regions.sql", "CREATE TABLE dwh.Regions (Id int PRIMARY KEY);"}})
        Dim sent = SentSql(New DeployProjectAction(p), p.EngineContext).ToList
        Dim customers = sent.FindIndex(Function(s) s.Contains("CREATE TABLE dwh.Customers ("))
        ' Regions must sit at an index from 0 up to just before Customers.
        Assert.InRange(sent.FindIndex(Function(s) s.Contains("CREATE TABLE dwh.Regions (")), 0, customers - 1)
        ' In the template's own pair, audit.Logs goes before audit.LogStatements.
        Assert.InRange(sent.FindIndex(Function(s) s.Contains("CREATE TABLE audit.Logs (")), 0, sent.FindIndex(Function(s) s.Contains("CREATE TABLE audit.LogStatements (")) - 1)
    End Sub

    <Fact>
    Public Sub DependentTablesOfTablesReferencingThemselvesOrEachOtherEnd()
        ' Employees references itself through BossId and references Teams, and Teams references
        ' Employees: a self reference and a cycle.
        Dim p = Projects.DefaultProject(New Dictionary(Of String, String) From {
            {"Tables/dwh.Employees.sql", "CREATE TABLE dwh.Employees (Id int PRIMARY KEY, BossId int REFERENCES dwh.Employees (Id), TeamId int REFERENCES dwh.Teams (Id));"},
            {"Tables/dwh.Teams.sql", "CREATE TABLE dwh.Teams (Id int PRIMARY KEY, LeadId int REFERENCES dwh.Employees (Id));"}})
        ' With incluirRoot:=True the start table is in the result, and the walk ends despite the
        ' cycle, listing each table once.
        Dim names = p.BuscarTabla("[dwh].[Teams]").TodasLasTablasDependientes(incluirRoot:=True).Select(Function(t) t.Name)
        ' Assert.Equal also checks the order: Employees first, then the root Teams.
        Assert.Equal({"[dwh].[Employees]", "[dwh].[Teams]"}, names)
    End Sub

    <Fact>
    Public Sub ExcludedFileIsNotDeployed()
        Dim p = Projects.DefaultProject()
        ' The file is excluded in the open project and deployed from a fresh Open, so the
        ' exclusion is read from disk.
        p.SydadexFiles.Single(Function(f) f.FileInfo.Name = "dwh.DimDates.sql").Exclude()
        Dim again = Projects.Open(p.Carpeta)
        Dim sent = SentSql(New DeployProjectAction(again), again.EngineContext).ToList
        Assert.DoesNotContain(sent, Function(s) s.Contains("CREATE TABLE dwh.DimDates ("))
        ' The other template tables are still deployed.
        Assert.Contains(sent, Function(s) s.Contains("CREATE TABLE audit.Logs ("))
    End Sub

    <Fact>
    Public Sub ExecuteFromHereRunsTheWorkflowCallsFromTheChosenProcedureOn()
        ' dwh.Main makes three calls in order, and the node chosen is dwh.LoadCustomers, the
        ' second one.
        Dim p = Projects.DefaultProject(New Dictionary(Of String, String) From {
            {"Procedures/dwh.Main.sql", "CREATE PROCEDURE dwh.Main AS" & vbLf & "BEGIN" & vbLf & "EXECUTE dbo.Initialization;" & vbLf &
                                        "EXECUTE dwh.LoadCustomers;" & vbLf & "EXECUTE [dwh].[Load];" & vbLf & "END"},
            {"Procedures/dwh.LoadCustomers.sql", CustomersFile}})
        Dim main = p.BuscarProcedimiento("[dwh].[Main]")
        ' The command of the procedure node under dwh.Main, on dwh.LoadCustomers.
        Dim run As New ExecuteChildrenProceduresAction(main, p.BuscarProcedimiento("[dwh].[LoadCustomers]"))
        ' SubActions are not run: each one is only turned into the SQL it would send.
        Dim sent = run.SubActions.Cast(Of ValmeZo.ExecuteProcedureAction).
            Select(Function(a) New SydadexSqlExecutionRequest(a.Code, p.EngineContext).SQL).ToList
        ' The run starts at the chosen call and leaves out dbo.Initialization; the unbracketed
        ' dwh.LoadCustomers comes back bracketed.
        Assert.Equal({"EXECUTE [dwh].[LoadCustomers]", "EXECUTE [dwh].[Load]"}, sent)
    End Sub

    <Fact>
    Public Sub ExecuteFromHereInAWorkflowRunsATableNodeAsItsLoad()
        Dim p = Projects.DefaultProject()
        ' ToIdentifier turns the dotted text into the identifier the workflow item holds.
        Dim dates As New Workflow(WorkflowType.ExecuteTable) With {.Table = "dwh.DimDates".ToIdentifier}
        Dim load As New Workflow(WorkflowType.Paquete) With {.Procedure = "dwh.Load".ToIdentifier}
        ' The command of a workflow node: that node and the siblings after it, in one unnamed call.
        Dim run As New ExecuteWorkflowAction(New Workflow(WorkflowType.CallAction) With {.WorkflowItems = {dates, load}.ToList})
        ' A source no driver opens: the run stops at the first statement it sends, which it records.
        Dim context = p.EngineContext
        ' The connection is swapped on the project's own context, where SentBy builds a new one
        ' with CreateEngineContext.
        context.Connection = New DatasourceGeneric With {.Name = "unreachable", .ConnectionString = "Driver={No such driver}", .Dialect = SqlDialect.SqlServer2000}
        Assert.ThrowsAny(Of Exception)(Sub() context.Execute(run))
        ' Only one request is recorded: the table node's, first of the two siblings.
        Dim first = Assert.Single(run.AllSydadexSqlRequests)
        ' A table node runs as EXECUTE of its table's default load procedure, where the
        ' Sydadex.Etl ExecuteProcedureAction sends EXEC.
        Assert.Equal("EXECUTE " & dates.Table.DefaultLoadProcedureName, first.SQL)
    End Sub

    <Fact>
    Public Sub LoadHistoryAndGanttReportsAreSavedWithTheProjectAndReadTheRunsOfTheName()
        Dim p = Projects.DefaultProject()
        ' LastLogGanttSql takes any name; 'WORKFLOW Load' becomes the @Name value checked below.
        Dim gantt = "WORKFLOW Load".LastLogGanttSql
        ' The columns the program's Gantt report options name.
        For Each column In {"Id", "ParentId", "Description", "StartDate", "EndDate", "MessageError"}
            Assert.Contains($" AS {column}", gantt)
        Next
        Assert.Contains("JOIN Run AS r ON l.ParentId = r.Id", gantt)
        ' As the report panel runs it: one query sending the whole text at once (T-SQL variables
        ' live within one request), its rows those of the dynamic query, the name passed as @Name.
        For Each report In {gantt, "[dwh].[Load]".LastLogsSql}
            Assert.IsType(Of ExecuteQueryAction)(Assert.Single(New ExecuteTelviZoCodeAction(report, "Report", p.StrategiesFile).SubActions))
            ' Turning the text into an instruction and building its request gives the same text
            ' back.
            Assert.Equal(report, New SydadexSqlExecutionRequest(report.ToInstruction, p.EngineContext).SQL)
            ' Transpile also leaves the report unchanged.
            Assert.Equal(report, String.Join(vbLf, p.Transpile(report)))
        Next
        ' The whole report is one sp_executesql call, and @Sql is declared inside its quoted text.
        Assert.StartsWith("EXEC sp_executesql N'DECLARE @Sql nvarchar(max);", gantt)
        ' The name is bound once at the end and handed on to the inner sp_executesql.
        Assert.Contains("ELSE EXEC sp_executesql @Sql, N''@Name nvarchar(4000)'', @Name = @Name;', N'@Name nvarchar(4000)', @Name = N'WORKFLOW Load'", gantt)
        ' WITH RESULT SETS fixes the six columns of the loop above, with their types.
        Assert.EndsWith("WITH RESULT SETS ((Id bigint NULL, ParentId bigint NULL, Description nvarchar(max) NULL, StartDate datetime2 NULL, EndDate datetime2 NULL, MessageError nvarchar(max) NULL))", gantt)

        ' The first report sets no VisualizationMode and reads back as OnlyTable.
        p.Reports = {New EtlReport With {.Name = "Load history", .SydadexSql = "[dwh].[Load]".LastLogsSql},
                     New EtlReport With {.Name = "Load", .SydadexSql = gantt, .VisualizationMode = EtlReportVisualizationMode.Gantt,
                                         .VisualizationOptions = New GanttEtlOptions With {.IdColumn = "Id", .ParentIdColumn = "ParentId", .NameColumn = "Description"}}}
        p.TrySave()
        ' Reports are saved with the project and read back in the order they were saved.
        Dim read = Projects.Open(p.Carpeta).Reports.ToList
        Assert.Equal(2, read.Count)
        Assert.Equal("[dwh].[Load]".LastLogsSql, read(0).SydadexSql)
        Assert.Equal(EtlReportVisualizationMode.OnlyTable, read(0).VisualizationMode)
        Assert.Equal(gantt, read(1).SydadexSql)
        Assert.Equal(EtlReportVisualizationMode.Gantt, read(1).VisualizationMode)
        Assert.Equal("ParentId", Assert.IsType(Of GanttEtlOptions)(read(1).VisualizationOptions).ParentIdColumn)
    End Sub

    <Fact>
    Public Sub CatalogUsageListsTheCatalogsAndItemsReadingATable()
        ' The catalog reads dwh.DimDates under the alias d and has one item, Year, defined as
        ' d.[Year].
        Dim catalog As New CommonCatalog With {
            .Name = "Sales",
            .Tables = New List(Of ITable) From {New CommonTable With {.TableName = "dwh.DimDates", .TableAlias = "d"}},
            .Items = New List(Of IBusinessItem) From {New CommonBusinessItem With {.Name = "Year", .Definition = "d.[Year]".ToExpression}}}
        ' One catalog file holds a serialized catalog, and the other holds text cut off midway.
        Dim p = Projects.DefaultProject(New Dictionary(Of String, String) From {
            {"Catalogs/Sales.metadata", catalog.SydadexSerialize},
            {"Catalogs/Broken.metadata", "CATALOG (TABLES ("}})
        ' This check runs before CatalogsWithReference is read below.
        p.CheckTablesUsedByCatalogs()

        ' A file that does not deserialize keeps a null Catalog and its exception, and the other
        ' catalog still loads.
        Dim broken = p.CatalogFiles.Single(Function(f) f.File.Name = "Broken.metadata")
        Assert.Null(broken.Catalog)
        Assert.NotNull(broken.DeserializationException)
        Dim sales = p.CatalogFiles.Single(Function(f) f.File.Name = "Sales.metadata").Catalog
        ' A table that no catalog names has an empty list.
        Assert.Empty(p.BuscarTabla("[audit].[Logs]").CatalogsWithReference)
        Dim dimDates = p.BuscarTabla("[dwh].[DimDates]")
        ' The table refers to the same catalog object that its catalog file holds.
        Assert.Same(sales, Assert.Single(dimDates.CatalogsWithReference))
        ' What the usage panel lists under the catalog: its items reading the table, or one column.
        Assert.Equal("Year", Assert.Single(sales.GetBusinessItemsByTable(dimDates.CreateITable)).Name)
        Assert.Equal("Year", Assert.Single(sales.GetBusinessItemsByColumn(dimDates.CreateITable, "Year")).Name)
        ' A column that no item reads gives an empty list, not an error.
        Assert.Empty(sales.GetBusinessItemsByColumn(dimDates.CreateITable, "Month"))
    End Sub

    <Fact>
    Public Sub SourcesListNamesTheTablesFromOutsideTheProjectWithTheFilesReadingThem()
        ' dwh.Orders reads erp.Orders, the project's dwh.DimDates and staging.Customers, and
        ' dwh.Refunds reads staging.Customers written in capitals.
        Dim p = Projects.DefaultProject(New Dictionary(Of String, String) From {
            {"Procedures/dwh.Orders.sql", "CREATE PROCEDURE dwh.Orders AS" & vbLf &
                                          "SELECT o.Id, d.[Year] FROM erp.Orders o JOIN dwh.DimDates d ON d.DateKey = o.DateKey;" & vbLf &
                                          "SELECT * FROM staging.Customers;"},
            {"Procedures/dwh.Refunds.sql", "CREATE PROCEDURE dwh.Refunds AS" & vbLf & "SELECT * FROM STAGING.CUSTOMERS;"}})
        ' What the export writes: each source in order, with each file reading it.
        Dim sources = p.Origenes.OrderBy(Function(s) s).ToList
        ' dwh.DimDates is declared in the project, so it is no source, and STAGING.CUSTOMERS and
        ' staging.Customers count as one source.
        Assert.Equal(2, sources.Count)
        ' Sources are bracketed names, and the sort puts [erp] before [staging].
        Assert.Equal("[erp].[Orders]", sources(0))
        Assert.Equal({"dwh.Orders.sql"}, p.GetFilesWithReferenceTo(sources(0)).Select(Function(f) f.FileInfo.Name))
        ' The upper-case reference in dwh.Refunds.sql counts for the same source.
        Assert.Equal({"dwh.Orders.sql", "dwh.Refunds.sql"}, p.GetFilesWithReferenceTo(sources(1)).Select(Function(f) f.FileInfo.Name))
    End Sub

End Class

Imports System.IO
Imports ValmeZo
Imports Sydadex.Sql
Imports Sydadex.Etl

''' <summary>
''' The ETL program's jobs on a project made from the default template: the data behind its designers (the data
''' model diagram, the bulk importation job), a job run from its file, and where a statement of a file opens.
''' </summary>
Public Class EtlModelTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test and calls Dispose after it, so the projects made
    ''' here are released per test.
    ''' </summary>
    Private ReadOnly Projects As New TestProjects

    Public Sub Dispose() Implements IDisposable.Dispose
        Projects.Dispose()
    End Sub

    <Fact>
    Public Sub DataModelDiagramShowsTheColumnsAndForeignKeysOfTheProjectsTables()
        ' The inline REFERENCES clause is what makes Customers a child of Regions in the model.
        Dim p = Projects.DefaultProject(New Dictionary(Of String, String) From {
            {"Tables/dwh.Customers.sql", "CREATE TABLE dwh.Customers (Id int PRIMARY KEY, RegionId int REFERENCES dwh.Regions (Id));"},
            {"Tables/dwh.Regions.sql", "CREATE TABLE dwh.Regions (Id int PRIMARY KEY);"}})
        ' The diagram view's model is the project: its tables, each table's columns, and the tables joining to it.
        Dim model As IDataModel = p
        ' The dotted name is turned into an identifier for the lookup; names come back in
        ' bracketed form, such as [dwh].[Customers].
        Dim regions = model.FindTable("dwh.Regions".ToIdentifier)
        ' Assert.Single fails if no table, or more than one, has a foreign key into Regions.
        Dim customers = Assert.Single(model.FindTableChildren(regions))
        Assert.Equal("[dwh].[Customers]", customers.Identifier.FullName)
        ' Columns are expected in the order the CREATE TABLE declares them.
        Assert.Equal({"Id", "RegionId"}, customers.Columns.Select(Function(c) c.Name))
        Assert.Equal("[dwh].[Regions]", Assert.Single(customers.Joins).ParentName)
    End Sub

    <Fact>
    Public Sub BulkJobIsReadBackWithItsTablesOfEachKind()
        Dim p = Projects.DefaultProject()
        ' No installed driver matches this name, so nothing can connect; writing and reading the
        ' job must work without a connection.
        Dim source As New DatasourceGeneric With {.Name = "erp", .ConnectionString = "Driver={No such driver}"}
        ' One job holds both table kinds: a named source table with explicit columns, and a table
        ' filled by a SQL query.
        Dim bulk As New BulkAction With {.Name = "Import", .Sources = {source}, .TargetConnection = source, .Tables = New List(Of TableModel) From {
            New NameTableModel With {.SourceName = "erp", .TableName = "sales.Orders", .TargetTableName = "Orders",
                                     .Columns = {New CommonTableColumn With {.Name = "Id", .DataType = "int"}}},
            New SqlTableModel With {.SourceName = "erp", .TargetTableName = "Open", .SydadexSql = "SELECT Id FROM sales.Orders"}}}
        ' As the new importation job command writes it, and the jobs folder reads it back.
        Dim file = p.JobsDirectory.Combine("Import.job")
        file.WriteText(bulk.SydadexSerialize)
        ' The file is read back as the base EngineAction, and IsType checks that the concrete
        ' BulkAction type survived the round trip.
        Dim read = Assert.IsType(Of BulkAction)(file.TrySydadexDeserialize(Of EngineAction))
        Dim orders = Assert.IsType(Of NameTableModel)(read.Tables(0))
        Assert.Equal("sales.Orders", orders.TableName)
        Assert.Equal("Id", Assert.Single(orders.Columns).Name)
        Assert.Equal("SELECT Id FROM sales.Orders", Assert.IsType(Of SqlTableModel)(read.Tables(1)).SydadexSql)
        ' Assert.Same requires that GetSource resolves the table's source name to the very object
        ' in the read-back Sources.
        Assert.Same(read.Sources.Single, read.GetSource(read.Tables(1)))
    End Sub

    <Fact>
    Public Sub JobRunFromItsFileTakesRelativePathsFromTheJobsFolder()
        ' Main.job names Load.job by a relative path; the expected request below shows it was
        ' found under the jobs folder and run.
        Dim p = Projects.DefaultProject(New Dictionary(Of String, String) From {
            {"Jobs/Main.job", "JOB (EXECUTE JOB (FILE 'Load.job')) NAME 'Main'"}})
        ' The "Execute this job" command of the job's node, on a source no driver opens: the run
        ' stops at the first statement it sends, which it records.
        Dim run As New ExecuteTelviZoCodeAction(p.JobsDirectory.Combine("Main.job"), Nothing)
        Dim context = p.EngineContext
        context.Connection = New DatasourceGeneric With {.ConnectionString = "Driver={No such driver}"}
        ' ThrowsAny accepts any exception type, since only the failure to reach the missing driver
        ' matters here.
        Assert.ThrowsAny(Of Exception)(Sub() context.Execute(run))
        ' Exactly one recorded request shows the run stopped at the first statement it sent.
        Assert.Equal("EXECUTE dwh.Load", Assert.Single(run.AllSydadexSqlRequests).SQL)
    End Sub

    <Fact>
    Public Sub StatementLinesCountTheYamlHeaderOfTheFile()
        Dim p = Projects.DefaultProject(New Dictionary(Of String, String) From {
            {"Tables/dwh.Lines.sql", "---" & vbLf & "Description: lines" & vbLf & "---" & vbLf & "-- a table" & vbLf & "CREATE TABLE dwh.Lines (Id int);"}})
        Dim table = p.SydadexFiles.Single(Function(f) f.FilePath.EndsWith("dwh.Lines.sql")).Buscar("dwh.Lines")
        Assert.Equal(5, table.Location.LineNumber)
    End Sub

    <Fact>
    Public Sub DataModelCountsAForeignKeyAddedByAlterTable()
        ' Customers declares no reference inline; its foreign key comes only from the ALTER TABLE
        ' in the batch after GO.
        Dim p = Projects.DefaultProject(New Dictionary(Of String, String) From {
            {"Tables/dwh.Customers.sql", "CREATE TABLE dwh.Customers (Id int PRIMARY KEY, RegionId int);" & vbLf & "GO" & vbLf &
                                         "ALTER TABLE dwh.Customers ADD CONSTRAINT FK_Customers_Regions FOREIGN KEY (RegionId) REFERENCES dwh.Regions (Id);"},
            {"Tables/dwh.Regions.sql", "CREATE TABLE dwh.Regions (Id int PRIMARY KEY);"}})
        Dim model As IDataModel = p
        Dim customers = Assert.Single(model.FindTableChildren(model.FindTable("dwh.Regions".ToIdentifier)))
        Assert.Equal("[dwh].[Regions]", Assert.Single(customers.Joins).ParentName)
    End Sub

    <Fact>
    Public Sub StatementSqlShownIsTranspiledAsTheActiveEnvironmentRunsIt()
        Dim p = Projects.DefaultProject()
        ' The SQL the statement diagram and the table preview show (Transpile of one text).
        Dim sql = String.Join(vbLf, p.Transpile("CREATE PROCEDURE dwh.LoadCustomers AS" & vbLf &
            "LOAD INTO dwh.Customers KEY (Id) SELECT Id, Name FROM staging.Customers;"))
        ' The expected fragment, with bracketed names and getdate, is the output of the default
        ' environment's SQL Server dialect.
        Assert.Contains("THEN UPDATE SET t.[DeleteDate] = getdate()", sql)
        ' Making an ANSI-dialect environment active changes how the next Transpile renders its
        ' text: TOP 1 becomes a trailing LIMIT 1.
        p.EntornoActivo = p.Entornos.NuevoEntorno(New Entorno With {
            .Name = "pg", .Datasource = New DatasourceGeneric With {.ConnectionString = "Driver={PostgreSQL Unicode}", .Dialect = SqlDialect.Ansi}})
        Assert.EndsWith("LIMIT 1", Assert.Single(p.Transpile("SELECT TOP 1 Name FROM dwh.Customers")))
    End Sub

    <Fact>
    Public Sub FlowDeploySendsANameHoldingRootAsWritten()
        Dim p = Projects.DefaultProject(New Dictionary(Of String, String) From {
            {"Procedures/dwh.LoadTree.sql", "CREATE PROCEDURE dwh.LoadTree AS" & vbLf & "SELECT RootId FROM dwh.Tree;"}})
        ' A package workflow naming one procedure must yield exactly one deploy sub-action.
        Dim deployed = Assert.Single(New DeployProceduresAction(p, New Workflow(WorkflowType.Paquete) With {.ProcedureName = "dwh.LoadTree"}).SubActions)
        ' Instruction is read late-bound through CObj; the SQL built from it must keep RootId
        ' exactly as written in the file.
        Assert.Contains("SELECT RootId FROM dwh.Tree", New SydadexSqlExecutionRequest(CType(CObj(deployed).Instruction, IStatement), p.EngineContext).SQL)
    End Sub

End Class

''' <summary>A bulk table read from a Sydadex SQL query on the PostgreSQL source.</summary>
<Collection("ODBC database")>
Public Class EtlModelOdbcTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub SqlTableReadsItsColumnsAndRowsThroughTheSourcesDialect()
        ' The query uses TOP and bracketed names, which must be rendered in the source's dialect
        ' before PostgreSQL runs it.
        Dim table As New SqlTableModel With {.SourceName = "odbc", .TargetTableName = "Top",
            .SydadexSql = "SELECT TOP 2 [nombre] FROM odbc_jobs.clientes ORDER BY id"}
        Dim bulk As New BulkAction With {.Sources = {Source()}, .TargetConnection = Source(), .Tables = New List(Of TableModel) From {table}}
        ' The table's columns are taken from the query's result, so nombre is the only one.
        table.UpdateColumnsFromSource(bulk)
        Assert.Equal({"nombre"}, table.Columns.Select(Function(c) c.Name))
        Dim dt = table.ReadData(bulk.GetDataSource(table), bulk.GetEngineContext(table))
        ' TOP 2 with ORDER BY id gives the first two rows by id, Ana and then Luis.
        Assert.Equal({"Ana", "Luis"}, dt.Rows.Cast(Of System.Data.DataRow).Select(Function(r) CStr(r(0))))
    End Sub

End Class

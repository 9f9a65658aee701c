Imports System.IO
Imports ValmeZo
Imports Sydadex.Sql
Imports Sydadex.Etl

''' <summary>
''' The deploy of an ETL project as the program runs it: the project's deploy action executed by the
''' engine on the active environment, and a flow's deploy.
''' </summary>
<Collection("ODBC database")>
Partial Public Class DeployTests
    Inherits OdbcDatabaseTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own TestProjects, and
    ''' Dispose releases it afterwards.
    ''' </summary>
    Private ReadOnly Projects As New TestProjects

    ''' <summary>A new project on the data source, its scripts those given (the blank project's go, its strategies file too when asked).</summary>
    Private Function NewProject(ds As IDataSource, scripts As Dictionary(Of String, String), Optional strategies As Boolean = True) As Proyecto
        Dim dir = Projects.NewFolder()
        Proyecto.CreateProject(dir, ds, copyDemoProject:=False)
        ' Marks each .sql file for deletion except Strategies.sql. When strategies is False the Or
        ' makes every file match, so Strategies.sql is deleted too.
        For Each f In dir.GetFiles("*.sql", SearchOption.AllDirectories).Where(Function(x) x.Name <> "Strategies.sql" OrElse Not strategies)
            f.Delete()
        Next
        For Each s In scripts
            ' Keys are paths relative to the project folder. WriteAllText creates no folders, so
            ' each key's folder must already exist in the created project.
            File.WriteAllText(Path.Combine(dir.FullName, s.Key), s.Value)
        Next
        Dim p = Projects.Open(dir)
        ' With the strategies file deleted, the project's pointer to it is cleared as well.
        If Not strategies Then p.StrategiesFileName = Nothing
        ' Deploys and engine contexts work on the active environment, so the first one is made
        ' active.
        p.EntornoActivo = p.Entornos.First()
        Return p
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Projects.Dispose()
    End Sub

    <Fact>
    Public Sub DeployProjectRunsEveryStepOnTheEnvironmentWithItsVariables()
        Scalar("DROP SCHEMA IF EXISTS deploy_tests CASCADE; CREATE SCHEMA deploy_tests; SELECT 1")
        Dim p = NewProject(Source(), New Dictionary(Of String, String) From {
            {"Tables/Regions.sql", "CREATE TABLE $(Schema).Regions (Id int PRIMARY KEY, Name varchar(50));"},
            {"Procedures/RegionNames.sql", "CREATE VIEW $(Schema).RegionNames AS SELECT Name FROM $(Schema).Regions;"}})
        ' The variable is added to the environment NewProject made active, so both scripts get
        ' $(Schema) replaced by deploy_tests.
        p.EntornoActivo.Variables.Add(New Replacement("$(Schema)", "deploy_tests"))

        Dim deploy As New DeployProjectAction(p)
        p.CreateEngineContext().Execute(deploy)

        ' One SQL request for each script: the table and the view.
        Assert.Equal(2, deploy.AllSydadexSqlRequests.Count)
        ' PostgreSQL's information_schema.tables lists views beside base tables, so a count of 2
        ' means both the table and the view exist.
        Assert.Equal(2L, CLng(Scalar("SELECT count(*) FROM information_schema.tables WHERE table_schema = 'deploy_tests'")))
    End Sub

    <Fact>
    Public Sub FlowDeployFindsTheProcedureItNamesWithoutBrackets()
        ' The SQL Server source is only used to build SQL text. Nothing is executed; the test
        ' reads the SQL the single sub-action would send.
        Dim p = NewProject(New DatasourceSqlServer With {.Server = "localhost", .DatabaseName = "Deploy"}, New Dictionary(Of String, String) From {
            {"Procedures/dwh.LoadOrders.sql", "CREATE PROCEDURE [dwh].[LoadOrders] AS" & vbLf & "SELECT 1 AS One;"}})
        ' The workflow names the procedure without brackets, while the file declares
        ' [dwh].[LoadOrders]. The deploy still has to find that file.
        Dim wf As New Workflow(WorkflowType.Paquete) With {.ProcedureName = "dwh.LoadOrders"}

        Dim deployed = Assert.Single(New DeployProceduresAction(p, wf).SubActions)
        ' CObj makes the Instruction access late-bound, so the sub-action's static type does not
        ' need to expose it.
        Dim sql = New SydadexSqlExecutionRequest(CType(CObj(deployed).Instruction, IStatement), p.EngineContext).SQL
        Assert.Contains("PROCEDURE [dwh].[LoadOrders]", sql)
        Assert.Contains("SELECT 1 AS One", sql)
    End Sub

    <Fact>
    Public Sub FlowDeployReplacesTheActiveEnvironmentsVariables()
        Dim p = NewProject(New DatasourceSqlServer With {.Server = "localhost", .DatabaseName = "Deploy"}, New Dictionary(Of String, String) From {
            {"Procedures/LoadOrders.sql", "CREATE PROCEDURE $(Schema).LoadOrders AS" & vbLf & "SELECT Id FROM $(Schema).Orders;"}})
        Dim environment = p.Entornos.First()
        environment.Variables.Add(New Replacement("$(Schema)", "etl"))
        p.EntornoActivo = environment

        ' The procedure name is given already replaced (etl.LoadOrders), while the file name keeps
        ' the unreplaced name.
        Dim deployed = Assert.Single(New DeployProceduresAction(p, New Workflow(WorkflowType.Paquete) With {.ProcedureName = "etl.LoadOrders"}).SubActions)
        Dim sql = New SydadexSqlExecutionRequest(CType(CObj(deployed).Instruction, IStatement), p.EngineContext).SQL
        Assert.Contains("PROCEDURE etl.LoadOrders", sql)
        Assert.Contains("FROM etl.Orders", sql)

        ' Duplicar adds a copy of the environment. The copy gets its own variable list and becomes
        ' active, so the next SQL must use stage rather than etl.
        p.Entornos.Duplicar(environment)
        p.Entornos.Last().Variables = {New Replacement("$(Schema)", "stage")}.ToList
        p.EntornoActivo = p.Entornos.Last()
        deployed = Assert.Single(New DeployProceduresAction(p, New Workflow(WorkflowType.Paquete) With {.ProcedureName = "stage.LoadOrders"}).SubActions)
        Assert.Contains("FROM stage.Orders", New SydadexSqlExecutionRequest(CType(CObj(deployed).Instruction, IStatement), p.EngineContext).SQL)
    End Sub

End Class

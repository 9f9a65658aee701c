Imports System.IO
Imports ValmeZo
Imports Sydadex.Sql
Imports Sydadex.Etl

''' <summary>
''' Scripts a PostgreSQL user of an ETL project writes, run as the program runs them (PostgreSQL through ODBC): a file
''' run from the editor, and the project's deploy.
''' </summary>
<Collection("ODBC database")>
Public Class PgScriptFaultsTests
    Inherits OdbcDatabaseTests
    Implements IDisposable

    Private ReadOnly Projects As New TestProjects

    Public Sub Dispose() Implements IDisposable.Dispose
        Projects.Dispose()
    End Sub

    ''' <summary>The code run as the editor runs a project's file, on an environment of the PostgreSQL source.</summary>
    Private Function EditorRun(code As String) As ExecuteTelviZoCodeAction
        Dim p = Projects.DefaultProject()
        p.EntornoActivo = p.Entornos.NuevoEntorno(New Entorno With {.Name = "pg", .Datasource = Source()})
        Dim run As New ExecuteTelviZoCodeAction(code, "Load.sql", p.StrategiesFile)
        p.CreateEngineContext().Execute(run)
        Return run
    End Function

    <Fact>
    Public Sub ADoBlockRunsFromTheEditorWithTheStatementsOfItsDollarQuotedBody()
        Scalar("DROP SCHEMA IF EXISTS pgscript_do CASCADE; CREATE SCHEMA pgscript_do; SELECT 1")
        Dim run = EditorRun("DO $$ BEGIN CREATE TABLE pgscript_do.t (id int); INSERT INTO pgscript_do.t VALUES (1); END $$;")
        Assert.Equal(ActionStatus.Correct, run.Status)
        Assert.Equal(1L, CLng(Scalar("SELECT count(*) FROM pgscript_do.t")))
    End Sub

    <Fact>
    Public Sub TheQueryAfterAFunctionWithATaggedDollarBodyGivesItsRowsInTheEditor()
        Scalar("DROP SCHEMA IF EXISTS pgscript_fn CASCADE; CREATE SCHEMA pgscript_fn; SELECT 1")
        Dim run = EditorRun("CREATE FUNCTION pgscript_fn.Next(x int) RETURNS int LANGUAGE plpgsql AS $fn$" & vbLf &
                            "BEGIN IF x > 0 THEN RETURN x + 1; END IF; RETURN 0; END; $fn$;" & vbLf &
                            "SELECT pgscript_fn.Next(1) AS v;")
        Assert.Equal(ActionStatus.Correct, run.Status)
        Assert.Equal(2, CInt(Assert.Single(run.Tables).Rows(0)("v")))
    End Sub

    <Fact>
    Public Sub ATableWithABusinessKeyWrittenUnquotedDeploysTwice()
        Scalar("DROP SCHEMA IF EXISTS pgscript_bk CASCADE; CREATE SCHEMA pgscript_bk; SELECT 1")
        Dim dir = Projects.NewFolder()
        Proyecto.CreateProject(dir, Source(), copyDemoProject:=False)
        For Each f In dir.GetFiles("*.sql", SearchOption.AllDirectories).Where(Function(x) x.Name <> "Strategies.sql")
            f.Delete()
        Next
        File.WriteAllText(Path.Combine(dir.FullName, "Tables", "Clientes.sql"),
                          "CREATE TABLE IF NOT EXISTS pgscript_bk.Clientes (Id int PRIMARY KEY, Nombre varchar(20) BUSINESS KEY);")
        Dim p = Projects.Open(dir)
        p.EntornoActivo = p.Entornos.First()
        For Each time In {1, 2}
            Dim deploy As New DeployProjectAction(p)
            p.CreateEngineContext().Execute(deploy)
            Assert.Equal(ActionStatus.Correct, deploy.Status)
        Next
        Assert.Equal("nombre", CStr(Scalar("SELECT column_name FROM information_schema.constraint_column_usage " &
                                           "WHERE table_schema = 'pgscript_bk' AND constraint_name = 'BK_Clientes'")))
    End Sub

End Class

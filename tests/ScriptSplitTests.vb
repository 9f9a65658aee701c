Imports ValmeZo
Imports Sydadex.Sql
Imports Sydadex.Etl

''' <summary>
''' Where a script splits into statements, run on the PostgreSQL test database or, for SQL Server's T-SQL, read as
''' text; and where a parse error of a file with a YAML header is reported.
''' </summary>
<Collection("ODBC database")>
Public Class ScriptSplitTests
    Inherits OdbcDatabaseTests
    Implements IDisposable

    ''' <summary>
    ''' These test projects are owned by the class and released in Dispose.
    ''' </summary>
    Private ReadOnly Projects As New TestProjects

    Public Sub Dispose() Implements IDisposable.Dispose
        Projects.Dispose()
    End Sub

    ''' <summary>The code run as the editor runs a project's file, on an environment of the PostgreSQL source.</summary>
    Private Function EditorRun(code As String) As ExecuteTelviZoCodeAction
        Dim p = Projects.DefaultProject()
        ' The pg environment is made active before the engine context is created, so the run goes
        ' to the PostgreSQL source.
        p.EntornoActivo = p.Entornos.NuevoEntorno(New Entorno With {.Name = "pg", .Datasource = Source()})
        Dim run As New ExecuteTelviZoCodeAction(code, "Load.sql", p.StrategiesFile)
        p.CreateEngineContext().Execute(run)
        Return run
    End Function

    <Theory>
    <InlineData("SET NOCOUNT ON")>
    <InlineData("SET XACT_ABORT ON")>
    <InlineData("SET IDENTITY_INSERT dbo.x ON")>
    <InlineData("ALTER DATABASE d SET READ_COMMITTED_SNAPSHOT ON")>
    Public Sub AnIfAfterASetOnIsItsOwnStatement(setOn As String)
        Dim condition = "IF (SELECT COUNT(*) FROM dbo.t) = 0" & vbLf & "DELETE FROM dbo.x"
        ' Exactly two statements must come out, each with its own text, so the IF is not read as
        ' part of the SET ... ON before it.
        Assert.Equal({setOn, condition}, (setOn & vbLf & condition).ToInstructions().Select(Function(i) i.SydadexSql()))
        ' An ON inside a join that is followed by if( keeps the query as one statement.
        Assert.Single("SELECT a FROM dbo.t JOIN dbo.u ON if(t.a = u.a) = YES".ToInstructions())
    End Sub

    <Theory>
    <InlineData("CREATE OR ALTER VIEW")>
    <InlineData("CREATE OR REPLACE VIEW")>
    <InlineData("CREATE VIEW")>
    Public Sub AViewWhoseQueryStartsWithWithIsOneStatement(create As String)
        Scalar("DROP SCHEMA IF EXISTS split_view CASCADE; CREATE SCHEMA split_view; SELECT 1")
        ' The WITH after AS must stay in the view's statement for each of the three CREATE forms.
        Dim script As New ExecuteTelviZoCodeAction(create & " split_view.v AS WITH c AS (SELECT 1 AS a) SELECT a FROM c", "Views", Nothing)
        Engine().Execute(script)
        Assert.Equal(ActionStatus.Correct, script.Status)
        ' The catalog view w reads v through its own common table expression and is deployed in
        ' the Ansi dialect.
        Dim view As New CommonTable("split_view", "w") With {.IsView = True,
            .SydadexSqlView = "WITH c AS (SELECT a FROM split_view.v) SELECT a FROM c".ToSydadexConsulta}
        Dim deploy As New DeployCatalogAction(New CommonCatalog With {.DataSource = Source(), .Dialect = SqlDialect.Ansi,
            .Tables = New List(Of ITable) From {view}}, Source())
        Engine().Execute(deploy)
        Assert.Equal(ActionStatus.Correct, deploy.Status)
        ' Reading w returns 1, which comes through v from its own expression c.
        Assert.Equal(1, CInt(Scalar("SELECT a FROM split_view.w")))
        ' The catalog's form, as SQL Server's T-SQL.
        Assert.Equal("CREATE OR ALTER VIEW dbo.w AS WITH c AS (SELECT 1 AS a) SELECT a FROM c",
                     Assert.Single("CREATE OR REPLACE VIEW dbo.w WITH c AS (SELECT 1 AS a) SELECT a FROM c".Transpile()))
    End Sub

    <Fact>
    Public Sub ADoBlockWithTheStatementsOfItsDollarQuotedBodyIsOneStatement()
        Scalar("DROP SCHEMA IF EXISTS split_do CASCADE; CREATE SCHEMA split_do; SELECT 1")
        ' The $$ body holds two semicolons, so the statement must end only at the semicolon after
        ' the closing $$.
        Dim script = EditorRun("DO $$ BEGIN CREATE TABLE split_do.t (id int); INSERT INTO split_do.t VALUES (1); END $$;")
        Assert.Equal(ActionStatus.Correct, script.Status)
        Assert.Equal(1L, CLng(Scalar("SELECT count(*) FROM split_do.t")))
    End Sub

    <Fact>
    Public Sub AFunctionWithATaggedDollarBodyEndsAtItsSemicolonAndTheQueryAfterItGivesItsRows()
        Scalar("DROP SCHEMA IF EXISTS split_fn CASCADE; CREATE SCHEMA split_fn; SELECT 1")
        ' The $fn$ tag encloses semicolons and END; the function ends at the semicolon after $fn$,
        ' and the SELECT on the next line is a separate statement.
        Dim script = EditorRun("CREATE FUNCTION split_fn.Next(x int) RETURNS int LANGUAGE plpgsql AS $fn$" & vbLf &
                               "BEGIN IF x > 0 THEN RETURN x + 1; END IF; RETURN 0; END; $fn$;" & vbLf &
                               "SELECT split_fn.Next(1) AS v;")
        Assert.Equal(ActionStatus.Correct, script.Status)
        ' Only the SELECT gives a result tab, and Next(1) returns 1 + 1 = 2.
        Assert.Equal(2, CInt(Assert.Single(script.Tables).Rows(0)("v")))
    End Sub

    <Theory>
    <InlineData("END", "(6,1)")>
    <InlineData("SELECT 'a", "(6,8)")>
    Public Sub AParseErrorUnderAYamlHeaderTellsTheFilesLine(line6 As String, where As String)
        Dim p = Projects.DefaultProject(New Dictionary(Of String, String) From {
            {"Tables/dwh.Broken.sql", "---" & vbLf & "title: Broken" & vbLf & "---" & vbLf & vbLf & "SELECT 1;" & vbLf & line6}})
        Dim broken = p.SydadexFiles.Single(Function(f) f.FileInfo.Name = "dwh.Broken.sql")
        ' A file that fails to parse keeps no instructions at all.
        Assert.Empty(broken.Instrucciones)
        Assert.EndsWith(where, broken.Error)
        ' Creating the deploy action throws a message that ends with the same line and column.
        Assert.EndsWith(where, Assert.ThrowsAny(Of Exception)(Function() New DeployProjectAction(p)).Message)
    End Sub

End Class

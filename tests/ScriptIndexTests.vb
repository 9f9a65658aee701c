Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' CREATE TABLE ... AS SELECT and nameless indexes of the script language, run on the PostgreSQL test database through
''' ODBC and read as SQL Server text, and script mistakes that end in the parser's syntax error.
''' </summary>
<Collection("ODBC database")>
Public Class ScriptIndexTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub ACreateTableAsSelectIsOneStatementOfAJob()
        Scalar("DROP SCHEMA IF EXISTS script_ctas CASCADE; CREATE SCHEMA script_ctas; SELECT 1")
        ' The job text is deserialized into an action; the CREATE TABLE AS SELECT sits inside one
        ' quoted CODE string and is expected to run as a single statement.
        Dim job = "EXECUTE SQL (CODE ('CREATE TABLE script_ctas.t AS SELECT 1 AS a'))".SydadexDeserialize(Of EngineAction)
        Engine().Execute(job)
        Assert.Equal(ActionStatus.Correct, job.Status)
        ' The table exists and holds the row from the SELECT, where a is 1.
        Assert.Equal(1, CInt(Scalar("SELECT a FROM script_ctas.t")))
    End Sub

    ''' <summary>
    ''' A nameless index is named IX_ plus the table and the column, with the table's name kept
    ''' exactly as written, $1 included; IF NOT EXISTS turns into a lookup in sys.indexes by that
    ''' name.
    ''' </summary>
    <Theory>
    <InlineData("CREATE INDEX ON [dbo].[log$1] (c)", "CREATE INDEX [IX_log$1_c] ON [dbo].[log$1] (c)")>
    <InlineData("CREATE INDEX ON s.Docs USING gin (Body)", "CREATE INDEX [IX_Docs_Body] ON s.Docs USING gin (Body)")>
    <InlineData("CREATE INDEX IF NOT EXISTS ON [dbo].[log$1] (c)", "IF NOT EXISTS (SELECT 1 FROM sys.indexes" &
        " WHERE name = N'IX_log$1_c' AND object_id = OBJECT_ID(N'[dbo].[log$1]'))" & vbLf & "CREATE INDEX [IX_log$1_c] ON [dbo].[log$1] (c)")>
    Public Sub ANamelessIndexTakesItsTableNameAsItIs(sql As String, expected As String)
        ' Line ends are turned into vbLf so the expected text does not depend on how Transpile
        ' ends its lines.
        Assert.Equal(expected, String.Join(vbLf, sql.Transpile()).Replace(vbCrLf, vbLf))
    End Sub

    <Fact>
    Public Sub AnIndexIfNotExistsReachesASourceWithoutDialectAsForAnsi()
        Scalar("DROP SCHEMA IF EXISTS script_gi CASCADE; CREATE SCHEMA script_gi; CREATE TABLE script_gi.tareas (id integer, hecha boolean); SELECT 1")
        ' No Dialect is set on this source, so the statement has to be treated as Ansi for
        ' PostgreSQL.
        Dim generic As New DatasourceGeneric With {.ConnectionString = ConnectionString}
        Dim sql = "CREATE INDEX IF NOT EXISTS ON script_gi.tareas (hecha)"
        generic.ExecuteNonQuery(sql)
        ' The second run must be skipped by IF NOT EXISTS; without it, it would fail on an index
        ' that already exists.
        generic.ExecuteNonQuery(sql)
        ' string_agg joins every index in the schema, so a single name shows that exactly one
        ' index was created.
        Assert.Equal("IX_tareas_hecha", CStr(Scalar("SELECT string_agg(indexname, ' ') FROM pg_indexes WHERE schemaname = 'script_gi'")))
    End Sub

    <Theory>
    <InlineData("IF (SELECT 1) = 1 SELECT 1 ELSE")>
    <InlineData("CREATE INDEX IF NOT EXISTS ON")>
    <InlineData("CREATE INDEX IF NOT EXISTS ON dbo.t")>
    Public Sub AnUnfinishedStatementIsASyntaxError(sql As String)
        ' ToList reads every instruction, so an error found at the end of the text is raised
        ' inside the lambda.
        Assert.Throws(Of Global.Crono.Sql.SyntaxErrorException)(Function() sql.ToInstructions().ToList())
    End Sub

End Class

Imports ValmeZo
Imports Sydadex.Sql

''' <summary>Scripts without semicolons run on PostgreSQL as the SQL editor's Run sends them: each statement on its own.</summary>
<Collection("ODBC database")>
Public Class ScriptProbeTests
    Inherits OdbcDatabaseTests

    ''' <summary>
    ''' Statements here are split by line breaks only; in each case the first cell of the last
    ''' result tab is compared.
    ''' </summary>
    <Theory>
    <InlineData("INSERT INTO probe_split.t (id) VALUES (3)" & vbLf & "SELECT count(*) FROM probe_split.t", "3")>
    <InlineData("SET enable_seqscan = on" & vbLf & "UPDATE probe_split.t SET id = 5 WHERE id = 1" & vbLf & "SELECT max(id) FROM probe_split.t", "5")>
    <InlineData("SELECT id FROM probe_split.t ORDER BY id OFFSET 1 ROWS FETCH NEXT 1 ROWS ONLY", "2")>
    <InlineData("SELECT id FROM probe_split.t ORDER BY id DESC FETCH FIRST 1 ROWS ONLY", "2")>
    <InlineData("ALTER TABLE probe_split.t ADD b int" & vbLf & "ALTER TABLE probe_split.t ADD c int" & vbLf & "SELECT count(*) FROM information_schema.columns WHERE table_schema = 'probe_split'", "3")>
    <InlineData("GRID SELECT id FROM probe_split.t WHERE id = 1" & vbLf & "SELECT count(*) FROM probe_split.t", "2")>
    Public Sub EachStatementOfAScriptRunsOnItsOwn(code As String, expected As String)
        ' The table is reset to ids 1 and 2 before each case; for example, the UPDATE turns 1 into
        ' 5, so max gives 5, and OFFSET 1 on ids in order 1, 2 gives 2.
        Scalar("DROP SCHEMA IF EXISTS probe_split CASCADE; CREATE SCHEMA probe_split; CREATE TABLE probe_split.t (id int); INSERT INTO probe_split.t VALUES (1), (2); SELECT 1")
        Dim script As New ExecuteTelviZoCodeAction(code, "Script", Nothing)
        Engine().Execute(script)
        Assert.Equal(ActionStatus.Correct, script.Status)
        ' Only the last tab is checked, so the GRID query's own tab comes before the count of 2.
        Assert.Equal(expected, script._Tables.Last.Rows(0)(0).ToString)
    End Sub

    <Fact>
    Public Sub AnAlterViewKeepsItsQuery()
        ' The SELECT after AS stays inside the ALTER VIEW, while SELECT 2 on the next line becomes
        ' its own statement.
        Assert.Equal({"ALTER VIEW dbo.v AS SELECT 1 AS a", "SELECT 2"}, ("ALTER VIEW dbo.v AS SELECT 1 AS a" & vbLf & "SELECT 2").Transpile())
    End Sub

End Class

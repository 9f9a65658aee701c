Imports System.IO
Imports ValmeZo
Imports Sydadex.Sql
Imports ValmeZo.Language

''' <summary>
''' Engine jobs as a user runs them, for what the other engine tests leave out: the options of a
''' script's GRID statement, the command-line tool's optional arguments and exit code, and a bulk
''' ODBC load that skips an empty SELECT.
''' </summary>
Public Class EngineToolsTests

    <Fact>
    Public Sub AGridStatementShowsTheColumnsAndPanelItDeclares()
        ' Each run gets its own database file from a new GUID, so repeated or parallel runs never
        ' share one; the file is deleted right after Execute, and the assertions that follow read
        ' only the action's results.
        Dim db = Path.Combine(Path.GetTempPath(), $"grid-{Guid.NewGuid():N}.db")
        ' The doubled braces in the interpolated string yield a literal {SQLite3} driver name in
        ' the connection string.
        Dim engine As New EngineContext With {.Connection = New DatasourceGeneric With {.ConnectionString = $"Driver={{SQLite3}};Database={db}"}}
        ' The GRID statement declares a single column City whose value is taken from the city
        ' field, plus a search panel 100 wide; the SELECT also yields a field n that the grid must
        ' not show.
        Dim script As New ExecuteTelviZoCodeAction("GRID SEARCH PANEL (WIDTH 100) GRID COLUMN (NAME 'City' VALUE '[city]') " &
                                                   "SELECT 'Lyon' AS city, 3 AS n;", "Grid", Nothing)
        engine.Execute(script)
        File.Delete(db)

        ' Single fails unless running the script produced exactly one GridAction among its
        ' sub-actions.
        Dim grid = script.SubActions.OfType(Of GridAction).Single.Grid
        Assert.Equal({"City"}, grid.Columns.Select(Function(c) c.Name))
        ' The row is read by the declared column name City, not by the source field name city.
        Assert.Equal("Lyon", CStr(grid.Data.Single()("City")))
        Assert.True(grid.SearchPanel.Visible)
        Assert.Equal(100, grid.SearchPanel.Width)
    End Sub

    <Fact>
    Public Sub AToolFillsOmittedArgumentsWithTheirDefaultsAndExitsWithTheCommandsCode()
        Dim tool As New EngineJobsTests.ToolProgram
        ' Only one argument is passed to greet, so the expected exit code 0 and the stored "Eva!"
        ' depend on the omitted arguments taking their defaults.
        Assert.Equal(0, tool.ExecuteAndTryUpdate({"greet", "Eva"}))
        ' Greeted is read through the type, so it holds what the greet command stored on its last
        ' run.
        Assert.Equal("Eva!", EngineJobsTests.ToolProgram.Greeted)
        ' The fail command's code 1 must come back unchanged as the tool's exit code.
        Assert.Equal(1, tool.ExecuteAndTryUpdate({"fail"}))
    End Sub

End Class

<Collection("ODBC database")>
Public Class EngineToolsOdbcTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub BulkOdbcSkipsASelectThatGivesNoRows()
        Dim query = "SELECT id, nombre FROM odbc_jobs.clientes WHERE id > 100"
        ' Tables holds the query text itself rather than a table name; with SkipEmptyTables set, a
        ' result with no rows must leave the action Correct.
        Dim action As New BulkOdbcDatabaseAction With {.ConnectionString = ConnectionString, .TargetConnection = Source(),
            .TargetSchema = "odbc_bulk", .Tables = {query}, .SkipEmptyTables = True}
        Engine().Execute(action)
        Assert.Equal(ActionStatus.Correct, action.Status)
        ' The log must hold the exact text of the omission literal formatted with the query, so
        ' any change to that literal's wording or placeholder breaks this match.
        Assert.Contains(action.AllLogMessages, Function(m) m.Text = String.Format(Literals.TheTableParameterBetweenQuotesNotHaveRecordsBulkIsOmited, query))
    End Sub

End Class

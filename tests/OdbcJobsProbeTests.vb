Imports Sydadex.Sql
Imports ValmeZo
Imports ValmeZo.Language

''' <summary>
''' Engine jobs on the database of the ODBC tests, as a user writes them in SDL: a bulk ODBC load
''' of a SELECT with parameters that skips empty sources, and a Boolean variable in an IF's SQL.
''' </summary>
<Collection("ODBC database")>
Public Class OdbcJobsProbeTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub BulkOdbcCountsASelectWithParametersWithTheirValues()
        ' @desde takes 100 from the parameter query below, and no client id in the test data
        ' exceeds it, so the source yields no rows and the load is skipped.
        Dim query = "SELECT id, nombre FROM odbc_jobs.clientes WHERE id > @desde"
        Dim action As New BulkOdbcDatabaseAction With {.ConnectionString = ConnectionString, .TargetConnection = Source(),
            .TargetSchema = "odbc_bulk", .Tables = {query}, .SkipEmptyTables = True, .Parameters = {"SELECT 100 AS desde".ToSydadexConsulta}}
        Engine().Execute(action)
        Assert.Equal(ActionStatus.Correct, action.Status)
        ' The skip message quotes the query as given, with @desde in it rather than its value.
        Assert.Contains(action.AllLogMessages, Function(m) m.Text = String.Format(Literals.TheTableParameterBetweenQuotesNotHaveRecordsBulkIsOmited, query))
    End Sub

    <Fact>
    Public Sub TheCurrentUserReachesAStatementThatHasNoOtherVariable()
        Dim eng = Engine()
        ' The table is dropped and made afresh so the count below sees only this run's insert. The
        ' trailing SELECT 1 gives ExecuteScalar a value.
        Scalar("DROP TABLE IF EXISTS odbc_jobs.firmas; CREATE TABLE odbc_jobs.firmas (usuario varchar(100)); SELECT 1")
        ' No variable is added to the engine, so a non-null usuario shows the engine supplies
        ' @CurrentUser itself.
        eng.Execute("EXECUTE SQL (CODE ('INSERT INTO odbc_jobs.firmas VALUES (@CurrentUser)'))".SydadexDeserialize(Of EngineAction))
        Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT count(*) FROM odbc_jobs.firmas WHERE usuario IS NOT NULL")))
    End Sub

    <Fact>
    Public Sub ABooleanVariableReachesAnAnsiSourceAsTrueOrFalse()
        ' The row starts false, so a true after the run can only come from the UPDATE.
        Scalar("DROP TABLE IF EXISTS odbc_jobs.tareas; CREATE TABLE odbc_jobs.tareas (id integer, hecha boolean); INSERT INTO odbc_jobs.tareas VALUES (1, false); SELECT 1")
        Dim eng = Engine()
        eng.AddVariables("@hecha", ExpressionNode.FromValue(True))
        ' The CONDITION reads the same @hecha, so the UPDATE runs only if the variable counts as
        ' true. The column is boolean, so the value must reach the source in a form it takes as a
        ' Boolean.
        eng.Execute("IF (EXECUTE SQL (CODE ('UPDATE odbc_jobs.tareas SET hecha = @hecha WHERE id = 1'))) CONDITION '@hecha'".SydadexDeserialize(Of EngineAction))
        Assert.True(CBool(Scalar("SELECT hecha FROM odbc_jobs.tareas WHERE id = 1")))
    End Sub

End Class

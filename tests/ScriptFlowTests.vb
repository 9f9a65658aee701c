Imports ValmeZo
Imports Sydadex.Sql

''' <summary>Scripts run from their text as the SQL editor's Run does: their flow and their result tabs.</summary>
Public Class ScriptFlowTests

    <Fact>
    Public Sub TryAndCatchBlocksAreSentAsOneStatement()
        Dim code = "BEGIN TRY" & vbLf & "  SELECT 1/0;" & vbLf & "END TRY" & vbLf & "BEGIN CATCH" & vbLf & "  PRINT ERROR_MESSAGE();" & vbLf & "END CATCH"
        Dim script As New ExecuteTelviZoCodeAction(code, "Script", Nothing)
        Dim unreachable As New DatasourceGeneric With {.Name = "unreachable", .ConnectionString = "Driver={No such driver}", .Dialect = SqlDialect.SqlServer2000}
        Assert.ThrowsAny(Of Exception)(Sub() unreachable.NewEngineContext().Execute(script))
        Assert.Equal(code, Assert.Single(script.AllSydadexSqlRequests).SQL.Replace(vbCrLf, vbLf))
    End Sub

End Class

''' <summary>Scripts run on PostgreSQL: each query of the script gives its own result tab.</summary>
<Collection("ODBC database")>
Public Class OdbcScriptFlowTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub AQueryWithCommonTableExpressionsGivesItsRowsAsAResultTab()
        Dim script As New ExecuteTelviZoCodeAction("WITH madrid AS (SELECT nombre FROM odbc_jobs.clientes WHERE ciudad = 'Madrid') SELECT nombre FROM madrid;" & vbLf &
                                                   "SELECT count(*) AS n FROM odbc_jobs.pedidos;", "Script", Nothing)
        Engine().Execute(script)
        Assert.Equal(ActionStatus.Correct, script.Status)
        Assert.Equal({"Ana", "3"}, script._Tables.Select(Function(t) Assert.Single(t.Rows.Cast(Of DataRow))(0).ToString))
    End Sub

End Class

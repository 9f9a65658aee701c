Imports Sydadex.Sql
Imports ValmeZo

''' <summary>SQL a user writes, run through the engine on the ODBC source: it reaches the source as written.</summary>
<Collection("ODBC database")>
Public Class GivenSqlTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub AConcatOfTheUserGivesWhatTheSourcesConcatGives()
        Dim action As New ExecuteQueryAction("SELECT CONCAT(id = 1, '') AS a FROM odbc_jobs.clientes WHERE id = 1".ToStatements.Single)
        Engine().Execute(action)
        Assert.Equal("t", CStr(action.GetDataOnce.Rows(0)(0)))
    End Sub

End Class

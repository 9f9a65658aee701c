Imports Sydadex.Sql
Imports ValmeZo

''' <summary>SQL a user writes, run through the engine on the ODBC source: it reaches the source as written.</summary>
<Collection("ODBC database")>
Public Class GivenSqlTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub AConcatOfTheUserGivesWhatTheSourcesConcatGives()
        ' The comparison id = 1 is Boolean on the source and CONCAT with '' turns it into text, so
        ' the expected "t" is what the source's own CONCAT gives for true when the expression
        ' reaches it unchanged.
        Dim action As New ExecuteQueryAction("SELECT CONCAT(id = 1, '') AS a FROM odbc_jobs.clientes WHERE id = 1".ToStatements.Single)
        Engine().Execute(action)
        Assert.Equal("t", CStr(action.GetDataOnce.Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub ACatalogItemsConcatGivesWhatTheSourcesConcatGives()
        Dim cat = CatalogQueryTests.Catalog()
        ' Redefining the item puts a Boolean inside CONCAT into the catalog's translation. The
        ' query filters on Ana, so "t" shows the comparison came back as the source's own CONCAT
        ' text.
        cat.AllBusinessItems.Single(Function(bi) bi.Name = "Madrileños").Definition = "CONCAT(c.ciudad = 'Madrid', '')".ToExpression
        Dim query As New Query(cat, "SELECT [Madrileños] FROM DATABASE [Ventas] WHERE [Cliente] = 'Ana'")
        Assert.Equal("t", CStr(cat.ExecuteQuery(New SydadexSqlExecutionRequest(query.SydadexSql, cat.EngineContext)).Rows(0)(0)))
    End Sub

End Class

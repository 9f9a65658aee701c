Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' Catalog queries of the catalog query tests on the ODBC source, as a user types them: mistakes in
''' an ordinary column or in the WHERE.
''' </summary>
<Collection("ODBC database")>
Public Class CatalogProbeTests
    Inherits OdbcDatabaseTests

    <Theory>
    <InlineData("SELECT [Ciudad], [Importe] * * 2 AS [X] FROM DATABASE [Ventas]")>
    <InlineData("SELECT [Ciudad], [Importe] FROM DATABASE [Ventas] WHERE [Importe] * * 2 > 1")>
    Public Sub ATypedColumnOrConditionThatDoesNotParseIsASyntaxError(sql As String)
        Dim cat = CatalogQueryTests.Catalog()
        Assert.ThrowsAny(Of Sydadex.Sql.SyntaxErrorException)(Function() New Query(cat, sql))
        Assert.ThrowsAny(Of Sydadex.Sql.SyntaxErrorException)(Function() cat.ExecuteQuery(New SydadexSqlExecutionRequest(sql, cat.EngineContext)))
    End Sub
End Class

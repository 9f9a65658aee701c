Imports System.Data
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' Catalog queries of the catalog query tests on the ODBC source, as a user types them: mistakes in
''' an ordinary column or in the WHERE, and a WHERE of the query editor
''' (null checks, contains / starts with / ends with).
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

    <Theory>
    <InlineData("[Ciudad] IS NOT NULL AND [Ciudad] <> 'Madrid'", "Amparo|Andrés|Eva|Luis")>
    <InlineData("[Ciudad] IS NULL OR [Cliente] = 'Eva'", "Eva")>
    <InlineData("[Ciudad] CONTAINS ('adri')", "Adela|Alba|Ana")>
    <InlineData("[Cliente] NOT STARTS WITH ('A')", "Eva|Luis")>
    <InlineData("[Ciudad] ENDS WITH ('lla') AND [Cliente] <> 'Luis'", "Amparo|Andrés")>
    Public Sub AQueryReadWithANullCheckOrATextOperatorRunsIt(where As String, expected As String)
        Dim cat = CatalogQueryTests.Catalog()
        Dim query As New Query(cat, $"SELECT [Cliente] FROM DATABASE [Ventas] WHERE {where}")
        Dim dt = cat.ExecuteQuery(New SydadexSqlExecutionRequest(query.SydadexSql, cat.EngineContext))
        Assert.Equal(expected, String.Join("|", dt.Rows.Cast(Of DataRow).Select(Function(r) r(0)).Order))
    End Sub
End Class

Imports System.Data
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' TOP n [PERCENT] OVER (window) of a catalog query whose window names an item that is not a column of the query,
''' run on the PostgreSQL test database through ODBC and written for SQL Server.
''' </summary>
<Collection("ODBC database")>
Public Class CatalogTopWindowTests
    Inherits OdbcDatabaseTests

    <Theory>
    <InlineData("1", "Lyon|Eva Madrid|Ana Sevilla|Luis")>
    <InlineData("50 PERCENT", "Lyon|Eva Madrid|Alba Madrid|Ana Sevilla|Andrés Sevilla|Luis")>
    Public Sub ATopWindowOrdersByAnItemThatIsNotAColumn(top As String, expected As String)
        Dim sql = $"SELECT TOP {top} OVER (PARTITION BY [Ciudad] ORDER BY [Importe] DESC) [Ciudad], [Cliente] FROM DATABASE [Ventas]"
        Dim cat = CatalogQueryTests.Catalog()
        Dim dt = cat.ExecuteQuery(New SydadexSqlExecutionRequest(sql, cat.EngineContext))
        Assert.Equal(expected, String.Join(" ", dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).Order))
        cat.Dialect = SqlDialect.SqlServer2000
        Assert.Contains("ROW_NUMBER() OVER (PARTITION BY (c.ciudad) ORDER BY (SUM(p.importe)) DESC) AS [Q_Top]", String.Join(vbLf, sql.Transpile({cat})))
    End Sub
End Class

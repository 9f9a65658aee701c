Imports System.Data
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' Catalog queries typed as text and read into a query, as the designer opens them, run on the PostgreSQL
''' test database through ODBC: the query rebuilt from its parts keeps what the text asks (a column that two ORDER BY items
''' name in the order of the first; an ORDER BY ending in a comma; an item in its guid form of a name two items share; an alias
''' written with the guid of an item of its name not selected, once two items share that name; a bare alias
''' of two that differ only in case, the one spelled as it).
''' </summary>
<Collection("ODBC database")>
Public Class TypedQueryTests
    Inherits OdbcDatabaseTests

    Private Shared Function Rows(cat As ICommonCatalog, sql As String) As String
        Return String.Join(" ", cat.ExecuteQuery(New SydadexSqlExecutionRequest(sql, cat.EngineContext)).Rows.Cast(Of DataRow).
                                    Select(Function(r) String.Join("|", r.ItemArray)))
    End Function

    <Theory>
    <InlineData("SELECT TOP 2 [Cliente], [Importe] FROM DATABASE [Ventas] ORDER BY [Importe] DESC", "Eva|100.00 Luis|60.00")>
    <InlineData("SELECT [Cliente], [Importe] FROM DATABASE [Ventas] QUALIFY [Importe] > 20 ORDER BY 2", "Ana|30.00 Luis|60.00 Eva|100.00")>
    <InlineData("SELECT TOP 1 OVER (PARTITION BY [Ciudad] ORDER BY [Importe] DESC) [Ciudad], [Cliente], [Importe] FROM DATABASE [Ventas] ORDER BY [Ciudad]",
                "Lyon|Eva|100.00 Madrid|Ana|30.00 Sevilla|Luis|60.00")>
    <InlineData("SELECT [Ciudad] AS [Lugar] FROM DATABASE [Ventas] ORDER BY [Lugar], [Ciudad] DESC", "Lyon Madrid Sevilla")>
    <InlineData("SELECT [Ciudad] FROM DATABASE [Ventas] ORDER BY [Ciudad] DESC,", "Sevilla Madrid Lyon")>
    <InlineData("SELECT TOP 1 OVER (PARTITION BY [Ciudad] ORDER BY [Desc] DESC) [Ciudad], [Cliente] AS [Desc] FROM DATABASE [Ventas] ORDER BY [Ciudad]",
                "Lyon|Eva Madrid|Ana Sevilla|Luis")>
    <InlineData("SELECT [Ciudad] AS [x], [Pais] AS [X] FROM DATABASE [Ventas] QUALIFY X = 'Francia'", "Lyon|Francia")>
    Public Sub ATypedQueryKeepsItsOrderQualifyAndTopWindow(sql As String, expected As String)
        Dim cat = CatalogQueryTests.Catalog()
        Assert.Equal(expected, Rows(cat, New Query(cat, sql).SydadexSql))
    End Sub

    <Fact>
    Public Sub AnOrderByItemInTheGuidFormOfANameTwoItemsShareOrdersByTheColumnOfThatItem()
        Dim cat = CatalogQueryTests.Catalog()
        Dim cliente = cat.AllBusinessItems.Single(Function(bi) bi.Name = "Cliente")
        Dim pais = cat.AllBusinessItems.Single(Function(bi) bi.Name = "Pais")
        pais.Name = "Cliente"
        Dim sql = $"SELECT [Cliente]|[{cliente.Guid}] AS [Nombre], [Cliente]|[{pais.Guid}] AS [Pais] FROM DATABASE [Ventas] " &
                  $"ORDER BY [Cliente]|[{pais.Guid}] DESC, [Cliente]|[{cliente.Guid}]"
        Assert.Equal("Eva|Francia Adela|España Alba|España Amparo|España Ana|España Andrés|España Luis|España",
                     Rows(cat, New Query(cat, sql).SydadexSql))
    End Sub

    <Fact>
    Public Sub AnOrderByAliasWrittenWithTheGuidOfAnItemOfItsNameNotSelectedOrdersByItsColumnOnceTwoItemsShareThatName()
        Dim cat = CatalogQueryTests.Catalog()
        Dim sql = New Query(cat, "SELECT [Ciudad] AS [Cliente], [Importe] AS [Total] FROM DATABASE [Ventas] ORDER BY [Cliente] DESC, [Total]").SydadexSql
        cat.AllBusinessItems.Single(Function(bi) bi.Name = "Pais").Name = "Cliente"
        Assert.Equal("Sevilla|87.00 Madrid|42.00 Lyon|100.00", Rows(cat, New Query(cat, sql).SydadexSql))
    End Sub

    <Fact>
    Public Sub ATopPercentRunsOnAnsiSourcesAndStaysTopPercentForSqlServer()
        Dim cat = CatalogQueryTests.Catalog()
        Dim sql = "SELECT TOP 50 PERCENT [Cliente] FROM DATABASE [Ventas] ORDER BY [Importe] DESC"
        Assert.Equal("Eva Luis Ana Andrés", Rows(cat, sql))
        cat.Dialect = SqlDialect.SqlServer2000
        Assert.Contains("TOP (50) PERCENT", String.Join(vbLf, sql.Transpile({cat})))
    End Sub

End Class

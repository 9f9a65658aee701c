Imports System.Data
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' Combinations of the report designer over the catalog of the catalog query tests on the ODBC source: a
''' calculated column over another (a ranking ordered by the % of the total), a column whose automatic name
''' holds a bracket after a rename, and the top filter's first rows of each group.
''' </summary>
<Collection("ODBC database")>
Public Class ReportDesignerProbeTests
    Inherits OdbcDatabaseTests


    Private Shared Function Rows(cat As ICommonCatalog, query As Query) As IEnumerable(Of String)
        Return cat.ExecuteQuery(New SydadexSqlExecutionRequest(query.SydadexSql, cat.EngineContext)).Rows.Cast(Of DataRow).
            Select(Function(r) String.Join("|", r.ItemArray)).Order
    End Function

    ''' <summary>A query of Cliente and Importe, with a calculated column of the given formula named automatically.</summary>
    Private Shared Function QueryWith(cat As CommonCatalog, formula As String) As Query
        Dim items = cat.AllBusinessItems.ToDictionary(Function(bi) bi.Name)
        Dim query As New Query(cat)
        query.Columns.AddColumna(items("Cliente"))
        query.Columns.AddColumna(items("Importe"))
        Dim c = query.NewColumn
        c.AutomaticAlias = True
        c.SydadexExpression.Value = formula.ToExpression
        query.Columns.AddColumna(c)
        Return query
    End Function

    <Fact>
    Public Sub ARankingOrderedByTheColumnOfThePercentageOfTheTotalRuns()
        Dim cat = CatalogQueryTests.Catalog()
        Dim query = QueryWith(cat, "pct([Importe])")
        Dim c = query.NewColumn
        c.AutomaticAlias = True
        c.SydadexExpression.Value = "rank(ORDER BY [pct(Importe)] DESC)".ToExpression
        query.Columns.AddColumna(c)
        Dim expected = CStr(Scalar("SELECT string_agg(n || '|' || r, ',' ORDER BY n) FROM (SELECT c.nombre AS n, RANK() OVER (ORDER BY SUM(p.importe) DESC) AS r
            FROM catalog_q.clientes c JOIN catalog_q.pedidos p ON p.cliente = c.id GROUP BY c.nombre) x"))
        Assert.Equal(expected, String.Join(",", Rows(cat, query).Select(Function(r) r.Split("|"c)(0) & "|" & r.Split("|"c)(3))))
    End Sub

    <Fact>
    Public Sub AColumnNamedAfterARenamedColumnWithABlankKeepsItsName()
        Dim cat = CatalogQueryTests.Catalog()
        Dim query = QueryWith(cat, "[Importe] * 2")
        Assert.NotEmpty(Rows(cat, query))
        query.Columns.Single(Function(c) c.Alias = "Importe").Alias = "Total ventas"
        Dim calculated = query.Columns.Last
        Dim dt = cat.ExecuteQuery(New SydadexSqlExecutionRequest(query.SydadexSql, cat.EngineContext))
        Assert.Equal("[Total ventas] * 2", calculated.AliasInterno)
        Assert.Equal("200.00", dt.Rows.Cast(Of DataRow).Single(Function(r) CStr(r(0)) = "Eva")(calculated.AliasInterno).ToString)
    End Sub

    <Fact>
    Public Sub TheTopFilterGivesTheFirstRowsOfEachGroupInItsOrder()
        Dim cat = CatalogQueryTests.Catalog()
        Dim items = cat.AllBusinessItems.ToDictionary(Function(bi) bi.Name)
        Dim query As New Query(cat)
        For Each itemName In {"Ciudad", "Cliente", "Importe"}
            query.Columns.AddColumna(items(itemName))
        Next
        query.TopFilter = New TopFilter With {.IsEnabled = True, .Limit = 1, .GroupBy = {"Ciudad"}, .OrderBy = {New ColumnOrder With {.ColumnName = "Importe", .OrderMode = OrderMode.Desc}}}
        Assert.Equal({"Lyon|Eva|100.00", "Madrid|Ana|30.00", "Sevilla|Luis|60.00"}, Rows(cat, query))
        Dim tsql = String.Join(vbLf, query.SydadexSql.Transpile({cat}))
        Assert.Contains("ROW_NUMBER() OVER (PARTITION BY [Ciudad] ORDER BY [Importe] DESC) AS [Q_Top]", tsql)
        Assert.Contains("WHERE [Q_Top] <= 1", tsql)
    End Sub
End Class

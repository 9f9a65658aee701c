Imports System.Data
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' Columns and filters the report designer writes, over the catalog of the catalog query tests on the ODBC source
''' (and their T-SQL as text): the catalog tree's count distinct, inverted predicates in the final filter and in a
''' calculated column, and a calculated column naming an item no column of the query holds.
''' </summary>
<Collection("ODBC database")>
Public Class ReportCommandsTests
    Inherits OdbcDatabaseTests


    ''' <summary>
    ''' Each row becomes its values joined with "|", in the order the query returns them.
    ''' </summary>
    Private Shared Function Rows(cat As ICommonCatalog, sql As String) As IEnumerable(Of String)
        Return cat.ExecuteQuery(New SydadexSqlExecutionRequest(sql, cat.EngineContext)).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray))
    End Function

    <Fact>
    Public Sub CountDistinctOfADimensionCountsItOverTheTablesOfTheMeasure()
        Dim cat = CatalogQueryTests.Catalog()
        Dim items = cat.AllBusinessItems.ToDictionary(Function(bi) bi.Name)
        Dim query As New Query(cat)
        ' Cantidad is added and later removed, but the count distinct's alias still names it, so
        ' the count stays over the tables of that measure.
        query.Columns.AddColumna(items("Pais"))
        query.Columns.AddColumna(items("Cantidad"))
        query.Columns.AddColumna(items("Cliente"), CustomSqlFunctions.countdistinct)
        query.Columns.Remove(query.Columns.Single(Function(c) c.Alias = "Cantidad"))
        ' The database computes the expected result from lineas through to paises: one "pais|n"
        ' pair per country, joined with commas in name order.
        Dim psql = CStr(Scalar("SELECT string_agg(nombre || '|' || n, ',' ORDER BY nombre) FROM (SELECT s.nombre, COUNT(DISTINCT c.nombre) AS n FROM catalog_q.lineas l
            JOIN catalog_q.pedidos p ON l.pedido = p.id JOIN catalog_q.clientes c ON p.cliente = c.id JOIN catalog_q.paises s ON c.pais = s.id GROUP BY s.nombre) x"))
        ' Order sorts the rows so they line up with string_agg's ORDER BY nombre.
        Assert.Equal(psql, String.Join(",", Rows(cat, query.SydadexSql).Order))
        Dim tsql = String.Join(vbLf, query.SydadexSql.Transpile({cat}))
        ' The transpiled T-SQL keeps the measure's name in the alias and reads from lineas, the
        ' measure's table.
        Assert.Contains("COUNT(DISTINCT (c.nombre)) AS [countdistinct(Cliente: Cantidad)]", tsql)
        Assert.Contains("FROM catalog_q.lineas AS [l]", tsql)
    End Sub

    <Fact>
    Public Sub AnInvertedPredicateRunsInTheFinalFilterAndInACalculatedColumn()
        Dim cat = CatalogQueryTests.Catalog()
        ' The if yields 1 when Total is above 50 and 0 otherwise, both in the column Grande and in
        ' the final filter.
        Dim query As New Query(cat, "SELECT [Ciudad], [Importe] AS [Total], CALCULATE if([Total] > 50) AS [Grande] FROM DATABASE [Ventas]")
        ' = NO keeps the rows where the condition is false, so only Madrid with Total 42.00
        ' remains, its Grande 0.
        query.FinalFilter = New ExpressionFilterable("if([Total] > 50) = NO".ToExpression(Nothing))
        Assert.Equal({"Madrid|42.00|0"}, Rows(cat, query.SydadexSql))
        Dim tsql = String.Join(vbLf, query.SydadexSql.Transpile({cat}))
        Assert.Contains("CASE WHEN [Total] > 50 THEN 1 ELSE 0 END AS [Grande]", tsql)
        Assert.Contains("WHERE CASE WHEN [Total] > 50 THEN 1 ELSE 0 END = 0", tsql)
    End Sub

    <Fact>
    Public Sub ACalculatedColumnNamingAnItemNoColumnHoldsIsDisabled()
        Dim cat = CatalogQueryTests.Catalog()
        Dim query As New Query(cat, "SELECT [Ciudad], [Importe] AS [Total], CALCULATE [Total] * 2 AS [Doble], CALCULATE [Cantidad] * 2 AS [Mal] FROM DATABASE [Ventas]")
        ' Mal names Cantidad, which no column of the query holds, so it is disabled; Doble refers
        ' to the column alias Total and stays.
        query.DisableColumnsWithErrors()
        Assert.Equal({"Ciudad", "Total", "Doble"}, query.Columns.Where(Function(c) c.IsEnabled).Select(Function(c) c.Alias))
        ' Lyon's Total of 100.00 doubles to 200.00 in Doble.
        Assert.Contains("Lyon|100.00|200.00", Rows(cat, query.SydadexSql))
    End Sub
End Class

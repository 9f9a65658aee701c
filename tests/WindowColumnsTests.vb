Imports System.Data
Imports System.Globalization
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' The calculated columns the report designer's commands make (% of the total, rankings, ABC,
''' percentile, running sums, margin), read over the result's columns of a query of a dimension and
''' a measure on the catalog of the catalog query tests: their T-SQL, their automatic names, and
''' their rows on the PostgreSQL source next to what the same window function gives there.
''' </summary>
<Collection("ODBC database")>
Public Class WindowColumnsTests
    Inherits OdbcDatabaseTests


    ''' <summary>
    ''' Each case gives a command's formula, the T-SQL with the automatic alias it must produce, and
    ''' the PostgreSQL window expression that should give the same values. NULLIF keeps a zero total
    ''' or divisor from failing, yielding NULL instead.
    ''' </summary>
    <Theory>
    <InlineData("pct([Importe])", "1.0 * [Importe] / NULLIF(SUM([Importe]) OVER (), 0) AS [pct(Importe)]",
                "1.0 * SUM(p.importe) / SUM(SUM(p.importe)) OVER ()")>
    <InlineData("rank(ORDER BY [Importe] DESC)", "RANK() OVER (ORDER BY [Importe] DESC) AS [Ranking]",
                "RANK() OVER (ORDER BY SUM(p.importe) DESC)")>
    <InlineData("pctrank(ORDER BY [Importe])", "PERCENT_RANK() OVER (ORDER BY [Importe]) AS [Ranking]",
                "PERCENT_RANK() OVER (ORDER BY SUM(p.importe))")>
    <InlineData("abc(quantile(3 ORDER BY [Importe] DESC))", "CASE NTILE(3) OVER (ORDER BY [Importe] DESC) WHEN 1 THEN 'A' WHEN 2 THEN 'B' WHEN 3 THEN 'C' END AS [ABC]",
                "CASE NTILE(3) OVER (ORDER BY SUM(p.importe) DESC) WHEN 1 THEN 'A' WHEN 2 THEN 'B' WHEN 3 THEN 'C' END")>
    <InlineData("percentile(ORDER BY [Importe])", "NTILE(100) OVER (ORDER BY [Importe]) AS [percentile(ORDER BY Importe)]",
                "NTILE(100) OVER (ORDER BY SUM(p.importe))")>
    <InlineData("runningsum([Importe] ORDER BY [Importe] DESC)", "SUM([Importe]) OVER (ORDER BY [Importe] DESC ROWS UNBOUNDED PRECEDING) AS [Importe accumulated]",
                "SUM(SUM(p.importe)) OVER (ORDER BY SUM(p.importe) DESC ROWS UNBOUNDED PRECEDING)")>
    <InlineData("runningpct([Importe] ORDER BY [Importe] DESC)", "1.0 * SUM([Importe]) OVER (ORDER BY [Importe] DESC ROWS UNBOUNDED PRECEDING) / NULLIF(SUM([Importe]) OVER (), 0) AS [Importe accumulated]",
                "1.0 * SUM(SUM(p.importe)) OVER (ORDER BY SUM(p.importe) DESC ROWS UNBOUNDED PRECEDING) / SUM(SUM(p.importe)) OVER ()")>
    <InlineData("margin([Importe], [IdCliente])", "1.0 * ([Importe] - [IdCliente]) / NULLIF([Importe], 0) AS [Margin]",
                "1.0 * (SUM(p.importe) - c.id) / SUM(p.importe)")>
    Public Sub AColumnOfACommandIsNamedWrittenAsTSqlAndGivesWhatItsWindowFunctionGivesOnTheDatabase(formula As String, tsql As String, window As String)
        Dim cat = CatalogQueryTests.Catalog()
        Dim items = cat.AllBusinessItems.ToDictionary(Function(bi) bi.Name)
        Dim query As New Query(cat)
        ' The three columns take indexes 0 to 2, so the command's column is index 3, which r(3)
        ' reads.
        query.Columns.AddColumna(items("Cliente"))
        query.Columns.AddColumna(items("IdCliente"))
        query.Columns.AddColumna(items("Importe"))
        ' As the designer's commands add it: a new column of the query with its automatic name.
        Dim c = query.NewColumn
        ' With AutomaticAlias the name comes from the formula, e.g. [pct(Importe)], [Ranking] or
        ' [ABC].
        c.AutomaticAlias = True
        c.SydadexExpression.Value = formula.ToExpression
        query.Columns.AddColumna(c)
        Dim sql = query.SydadexSql
        ' The SQL is generated as T-SQL text for the assertion. The dialect is then set back to
        ' Ansi before the query runs on the source.
        cat.Dialect = SqlDialect.Anything
        Assert.Contains(tsql, New SydadexSqlExecutionRequest(sql, cat.EngineContext).SQL)
        cat.Dialect = SqlDialect.Ansi
        ' Each row becomes client|value in invariant culture and is sorted ordinally, because
        ' window results do not fix the row order.
        Dim rows = cat.ExecuteQuery(New SydadexSqlExecutionRequest(sql, cat.EngineContext)).Rows.Cast(Of DataRow).
            Select(Function(r) $"{r(0)}|{Convert.ToString(r(3), CultureInfo.InvariantCulture)}").OrderBy(Function(s) s, StringComparer.Ordinal)
        ' The reference groups by client name and id like the query does. COALESCE turns NULL into
        ' an empty value, which matches the empty string from Convert.ToString on DBNull.
        Dim expected = CStr(Scalar($"SELECT string_agg(n || '|' || COALESCE(v::text, ''), ',') FROM (SELECT c.nombre AS n, {window} AS v
            FROM catalog_q.clientes c JOIN catalog_q.pedidos p ON p.cliente = c.id GROUP BY c.nombre, c.id) AS x"))
        Assert.Equal(expected.Split(","c).OrderBy(Function(s) s, StringComparer.Ordinal), rows)
    End Sub

    <Theory>
    <InlineData("rank(ORDER BY [Total ventas] DESC)")>
    <InlineData("runningsum(Importe ORDER BY Fecha DESC, Cliente)")>
    <InlineData("abc(quantile(3 ORDER BY Importe DESC))")>
    <InlineData("SUM(Importe) OVER (ORDER BY Fecha ROWS UNBOUNDED PRECEDING)")>
    Public Sub AnOrderByAmongTheArgumentsOfAFunctionIsReadAndWrittenBack(text As String)
        ' The text must be written back unchanged, including the ORDER BY inside the argument
        ' list.
        Assert.Equal(text, text.ToExpression.SydadexSql)
    End Sub

    <Theory>
    <InlineData("margin(4, 3)", 0.25)>
    <InlineData("margin(0, 3)", Nothing)>
    Public Sub AMarginIsTheShareOfAThatBLeavesAndNullWhenAIsZero(text As String, expected As Object)
        ' margin(4, 3) is (4 - 3) / 4 = 0.25. With a = 0 the result is Nothing, as NULLIF gives in
        ' the T-SQL. The value is converted to Double to compare with the InlineData value.
        Dim value = text.ToExpression.Evaluate(New ExpressionDictionary)
        Assert.Equal(expected, If(value Is Nothing, Nothing, CObj(CDbl(value))))
    End Sub
End Class

Imports System.Data
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' Catalog queries of the catalog query tests on the ODBC source: the top filter's first percent of each
''' group, and a typed column (calculated or not) or WHERE that does not parse.
''' </summary>
<Collection("ODBC database")>
Public Class CatalogQueryTopTests
    Inherits OdbcDatabaseTests

    ''' <summary>
    ''' At 50 percent, groups of 1 and 3 rows round up to 1 and 2 rows: Lyon keeps Eva, Madrid keeps
    ''' Ana 30 and Alba 7, and Sevilla keeps Luis 60 and Andrés 15.
    ''' </summary>
    <Fact>
    Public Sub TheTopPercentFilterGivesTheFirstPercentOfEachGroupRoundedUp()
        Dim cat = CatalogQueryTests.Catalog()
        Dim items = cat.AllBusinessItems.ToDictionary(Function(bi) bi.Name)
        Dim query As New Query(cat)
        For Each itemName In {"Ciudad", "Cliente", "Importe"}
            query.Columns.AddColumna(items(itemName))
        Next
        query.TopFilter = New TopFilter With {.IsEnabled = True, .Limit = 50, .IsPercent = True, .GroupBy = {"Ciudad"},
            .OrderBy = {New ColumnOrder With {.ColumnName = "Importe", .OrderMode = OrderMode.Desc}}}
        Dim dt = cat.ExecuteQuery(New SydadexSqlExecutionRequest(query.SydadexSql, cat.EngineContext))
        Assert.Equal({"Lyon|Eva|100.00", "Madrid|Alba|7.00", "Madrid|Ana|30.00", "Sevilla|Andrés|15.00", "Sevilla|Luis|60.00"},
                     dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).Order)
        Dim tsql = String.Join(vbLf, query.SydadexSql.Transpile({cat}))
        Assert.Contains("COUNT(*) OVER (PARTITION BY [Ciudad] ORDER BY [Importe] DESC" &
                        " ROWS BETWEEN UNBOUNDED PRECEDING AND UNBOUNDED FOLLOWING) AS [Q_Rows]", tsql)
        ' The percent test multiplies instead of dividing: with Q_Rows 3, Q_Top 2 gives 100 < 150
        ' and stays, while Q_Top 3 gives 200 and is cut; Q_Top 1 gives 0, so each non-empty group
        ' keeps its first row.
        Assert.Contains("WHERE ([Q_Top] - 1) * 100 < 50 * [Q_Rows]", tsql)
    End Sub

    ''' <summary>
    ''' A CALCULATE column, a typed column and the WHERE must each fail both when the Query is built
    ''' and when the text is run directly; ThrowsAny also accepts subclasses of the exception.
    ''' </summary>
    <Theory>
    <InlineData("SELECT [Ciudad], [Importe], CALCULATE [Importe] * * 2 AS [X] FROM DATABASE [Ventas]")>
    <InlineData("SELECT [Ciudad], [Importe] * * 2 AS [X] FROM DATABASE [Ventas]")>
    <InlineData("SELECT [Ciudad], [Importe] FROM DATABASE [Ventas] WHERE [Importe] * * 2 > 1")>
    Public Sub ATypedColumnOrConditionThatDoesNotParseIsASyntaxError(sql As String)
        Dim cat = CatalogQueryTests.Catalog()
        Assert.ThrowsAny(Of Sydadex.Sql.SyntaxErrorException)(Function() New Query(cat, sql))
        Assert.ThrowsAny(Of Sydadex.Sql.SyntaxErrorException)(Function() cat.ExecuteQuery(New SydadexSqlExecutionRequest(sql, cat.EngineContext)))
    End Sub
End Class

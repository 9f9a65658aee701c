Imports System.Data
Imports ValmeZo

''' <summary>
''' The ORDER BY of catalog queries run on the PostgreSQL test database through ODBC: positions keep the query
''' DISTINCT, a measure that is not a column groups the query, and with a calculated column an item that is not
''' a column (even one whose name a column's alias takes) orders the rows as it does without one, and so does a bare alias in any case;
''' a selected column written with its guid, as a Query orders it, with NULLS LAST, or as an item another column's alias names, keeps the query DISTINCT,
''' and an item written with its guid orders by that item even when a selected column's alias has its name, then by a calculated column after it.
''' </summary>
<Collection("ODBC database")>
Public Class CatalogQueryOrderTests
    Inherits OdbcDatabaseTests

    <Theory>
    <InlineData("SELECT [Ciudad] FROM DATABASE [Ventas] ORDER BY 1", "Lyon Madrid Sevilla")>
    <InlineData("SELECT [Ciudad] FROM DATABASE [Ventas] ORDER BY [Importe] DESC", "Lyon Sevilla Madrid")>
    <InlineData("SELECT [Ciudad], [Importe], CALCULATE [Importe] * 2 AS [Doble] FROM DATABASE [Ventas] ORDER BY [Cantidad]", "Sevilla Lyon Madrid")>
    <InlineData("SELECT [Ciudad] FROM DATABASE [Ventas] ORDER BY [Ciudad] DESC NULLS LAST", "Sevilla Madrid Lyon")>
    <InlineData("SELECT [Ciudad] AS [Lugar], CALCULATE [Lugar] AS [Copia] FROM DATABASE [Ventas] ORDER BY [Ciudad] DESC", "Sevilla Madrid Lyon")>
    <InlineData("SELECT [Ciudad] AS [Lugar], CALCULATE [Lugar] || '!' AS [Marca] FROM DATABASE [Ventas] ORDER BY Lugar DESC", "Sevilla Madrid Lyon")>
    <InlineData("SELECT [Ciudad] AS [lugar], CALCULATE [lugar] || '!' AS [Marca] FROM DATABASE [Ventas] ORDER BY Lugar DESC", "Sevilla Madrid Lyon")>
    <InlineData("SELECT [Ciudad] AS [lugar], [Pais] AS [desc], CALCULATE 1 AS [U] FROM DATABASE [Ventas] ORDER BY lugar DESC", "Sevilla Madrid Lyon")>
    <InlineData("SELECT [Ciudad] AS [Order], [Pais] AS [By], CALCULATE 1 AS [U] FROM DATABASE [Ventas] ORDER BY 1 DESC", "Sevilla Madrid Lyon")>
    <InlineData("SELECT [Pais], STRING_AGG([Ciudad], '' ORDER BY [Ciudad] DESC) AS [L], CALCULATE 1 AS [U] FROM DATABASE [Ventas]" &
        " ORDER BY STRING_AGG([Ciudad], '' ORDER BY [Ciudad] DESC)", "Francia España")>
    Public Sub ACatalogQueryOrdersByPositionsMeasuresAndItemsOutsideItsColumns(sql As String, expected As String)
        Dim cat = CatalogQueryTests.Catalog()
        Dim dt = cat.ExecuteQuery(New SydadexSqlExecutionRequest(sql, cat.EngineContext))
        Assert.Equal(expected, String.Join(" ", dt.Rows.Cast(Of DataRow).Select(Function(r) r(0))))
    End Sub

    <Theory>
    <InlineData("SELECT [Ciudad], CALCULATE [Ciudad] AS [Copia] FROM DATABASE [Ventas]", "Lyon Madrid Sevilla")>
    <InlineData("SELECT [Ciudad] FROM DATABASE [Ventas] QUALIFY [Ciudad] <> 'Lyon'", "Madrid Sevilla")>
    <InlineData("SELECT TOP 50 PERCENT [Ciudad] FROM DATABASE [Ventas]", "Lyon Madrid")>
    Public Sub AQueryOrderedByASelectedColumnInItsGuidFormKeepsItsRowsDistinct(sql As String, expected As String)
        Dim cat = CatalogQueryTests.Catalog()
        Dim query As New Query(cat, sql)
        query.Columns.First.OrderByPosition = 1
        Dim dt = cat.ExecuteQuery(New SydadexSqlExecutionRequest(query.SydadexSql, cat.EngineContext))
        Assert.Equal(expected, String.Join(" ", dt.Rows.Cast(Of DataRow).Select(Function(r) r(0))))
    End Sub

    ''' <summary>
    ''' With a calculated column, an item in its guid form ({0}) then that column, or an item's name that a selected column's
    ''' alias takes then another item, orders by the item, not by the column aliased with its name.
    ''' </summary>
    <Theory>
    <InlineData("[Cliente]|[{0}] DESC, [Uno] DESC", "12 13 15 11 10 17 14 16")>
    <InlineData("[Cliente], [Fecha]", "16 14 17 10 11 15 13 12")>
    Public Sub AnOrderByAnItemOfTheNameOfAColumnsAliasOrdersByThatItem(orderBy As String, expected As String)
        Dim cat = CatalogQueryTests.Catalog()
        Dim cliente = cat.AllBusinessItems.Single(Function(bi) bi.Name = "Cliente")
        Dim sql = "SELECT [Ciudad] AS [Cliente], [Pedido], CALCULATE [Pedido] * 2 AS [Uno] FROM DATABASE [Ventas] ORDER BY " &
                  String.Format(orderBy, cliente.Guid)
        Dim dt = cat.ExecuteQuery(New SydadexSqlExecutionRequest(sql, cat.EngineContext))
        Assert.Equal(expected, String.Join(" ", dt.Rows.Cast(Of DataRow).Select(Function(r) r(1))))
    End Sub

    ''' <summary>DESC NULLS LAST stays words in a catalog with an item of the name of one of them, typed or with the items' guids.</summary>
    <Theory>
    <InlineData("Last", False)>
    <InlineData("Desc", False)>
    <InlineData("Nulls", False)>
    <InlineData("Desc", True)>
    Public Sub DescNullsLastInTheOrderByOfACatalogWithAnItemOfTheNameOfOneOfItsWordsStayWords(name As String, guids As Boolean)
        Dim cat = CatalogQueryTests.Catalog()
        cat.AllBusinessItems.Single(Function(bi) bi.Name = "Producto").Name = name
        Dim sql = "SELECT [Ciudad] FROM DATABASE [Ventas] ORDER BY [Ciudad] DESC NULLS LAST"
        Dim dt = cat.ExecuteQuery(New SydadexSqlExecutionRequest(If(guids, cat.AddGuids(sql), sql), cat.EngineContext))
        Assert.Equal("Sevilla Madrid Lyon", String.Join(" ", dt.Rows.Cast(Of DataRow).Select(Function(r) r(0))))
    End Sub

    ''' <summary>An item named Desc right after TOP n, TOP (n) or TOP n OVER (window) gets its guid, which finds the item renamed.</summary>
    <Theory>
    <InlineData("SELECT TOP 2 Desc FROM DATABASE [Ventas] ORDER BY 1", "Adela Alba")>
    <InlineData("SELECT TOP (2) Desc FROM DATABASE [Ventas] ORDER BY 1", "Adela Alba")>
    <InlineData("SELECT TOP 1 OVER (PARTITION BY [Ciudad] ORDER BY [Importe]) Desc, [Ciudad] FROM DATABASE [Ventas] ORDER BY 2", "Eva Adela Amparo")>
    Public Sub AnItemNamedDescAfterTheTopOfAQueryGetsItsGuid(sql As String, expected As String)
        Dim cat = CatalogQueryTests.Catalog()
        Dim cliente = cat.AllBusinessItems.Single(Function(bi) bi.Name = "Cliente")
        cliente.Name = "Desc"
        sql = cat.AddGuids(sql)
        cliente.Name = "Cliente"
        Dim dt = cat.ExecuteQuery(New SydadexSqlExecutionRequest(sql, cat.EngineContext))
        Assert.Equal(expected, String.Join(" ", dt.Rows.Cast(Of DataRow).Select(Function(r) r(0))))
    End Sub

    ''' <summary>Visible columns put in a new order leave the hidden columns before them where they are.</summary>
    <Fact>
    Public Sub VisibleColumnsPutInANewOrderLeaveTheHiddenOnesInPlace()
        Dim query As New Query(CatalogQueryTests.Catalog(), "SELECT [Pais], [Cliente], [Ciudad], [Pedido] FROM DATABASE [Ventas]")
        query.Columns(0).IsVisible = False
        query.Columns(1).IsVisible = False
        query.Columns.EnsureSameVisibleOrder({query.Columns(3), query.Columns(2)})
        Assert.Equal({"Pais", "Cliente", "Pedido", "Ciudad"}, query.Columns.Select(Function(c) c.Alias))
    End Sub

End Class

Imports System.Data
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' Filters of the report designer over the catalog of the catalog query tests on the ODBC source: a text
''' operator of several values read into the editor, the empty value picked in the designer, the
''' editor's default filter of a measure, and a value or the empty value selected in the grid, also of a condition item's, a
''' comparison's or an OR's column and in a query whose filter is an OR, a condition item compared with a condition, and a query's OR
''' filter saved as SDL and read back, also when cleared.
''' </summary>
<Collection("ODBC database")>
Public Class DesignerFilterTests
    Inherits OdbcDatabaseTests

    Private Shared Function Rows(cat As ICommonCatalog, query As Query) As String
        Return String.Join("|", cat.ExecuteQuery(New SydadexSqlExecutionRequest(query.SydadexSql, cat.EngineContext)).Rows.Cast(Of DataRow).
                                    Select(Function(r) r(0)).Order)
    End Function

    <Fact>
    Public Sub AQueryReadWithATextOperatorOfSeveralValuesKeepsThemAllAndItsItem()
        Dim cat = CatalogQueryTests.Catalog()
        Dim ciudad = cat.AllBusinessItems.Single(Function(bi) bi.Name = "Ciudad")
        Dim query As New Query(cat, "SELECT [Cliente] FROM DATABASE [Ventas] WHERE [Ciudad] CONTAINS ('adri', 'yo')")
        Assert.Contains($"[Ciudad]|[{ciudad.Guid}] CONTAINS ('adri','yo')", query.SydadexSql)
        Assert.Equal("Adela|Alba|Ana|Eva", Rows(cat, query))
    End Sub

    <Theory>
    <InlineData("Ciudad", OperatorType.NoEstaRelleno, "")>
    <InlineData("IdCliente", OperatorType.IsNotNullNiEmpty, "Adela|Alba|Amparo|Ana|Andrés|Eva|Luis")>
    Public Sub TheEmptyValuePickedInTheDesignerFiltersOnTheDatabase(itemName As String, op As OperatorType, expected As String)
        Dim cat = CatalogQueryTests.Catalog()
        Dim items = cat.AllBusinessItems.ToDictionary(Function(bi) bi.Name)
        Dim query As New Query(cat)
        query.Columns.AddColumna(items("Cliente"))
        Dim empty As New Predicate(New ObjetoFiltrado(items(itemName), {DBNull.Value}))
        If op <> empty.Operator Then empty.Operator = op
        query.Predicates.Predicados.Add(empty)
        Assert.Equal(expected, Rows(cat, query))
    End Sub

    <Fact>
    Public Sub TheEditorsFilterOfAMeasureRunsInTheHaving()
        Dim cat = CatalogQueryTests.Catalog()
        Dim items = cat.AllBusinessItems.ToDictionary(Function(bi) bi.Name)
        Dim query As New Query(cat)
        query.Columns.AddColumna(items("Cliente"))
        query.Predicates.Predicados.AddPredicate(items("Importe"))
        query.Predicates.Predicados.AddPredicate(items("Madrileños"))
        Assert.Equal("Adela|Alba|Ana", Rows(cat, query))
        CType(query.Predicates.Predicados.First, Predicate).Expresiones.AsignarExpresiones({6.0})
        Assert.Equal("Alba|Ana", Rows(cat, query))
    End Sub

    <Fact>
    Public Sub TheGridsSelectionOfAValueOrOfTheEmptyValueFiltersItsColumn()
        Dim cat = CatalogQueryTests.Catalog()
        Dim query As New Query(cat, "SELECT [Cliente], [Ciudad] FROM DATABASE [Ventas]")
        query.Predicates.FilterColumn(query.Columns.Last, "Madrid", OperatorType.Equal)
        Assert.Equal("Adela|Alba|Ana", Rows(cat, query))
        query.Predicates.FilterColumn(query.Columns.Last, DBNull.Value, OperatorType.Equal)
        Assert.Contains("IS NULL", query.SydadexSql)
        Assert.Equal("", Rows(cat, query))
    End Sub

    ''' <summary>The exclusion of True in a condition item's or an OR's column keeps the other rows; its selection in a comparison's column, its rows.</summary>
    <Theory>
    <InlineData("[Madrileños]", OperatorType.NOEquals, "Amparo|Andrés|Eva|Luis")>
    <InlineData("([Ciudad] = 'Madrid') AS [M]", OperatorType.Equals, "Adela|Alba|Ana")>
    <InlineData("([Ciudad] = 'Madrid' OR [Ciudad] = 'Lyon') AS [ML]", OperatorType.NOEquals, "Amparo|Andrés|Luis")>
    Public Sub TheGridsSelectionOrExclusionOfTrueInAConditionsColumnFiltersItsRows(column As String, op As OperatorType, expected As String)
        Dim cat = CatalogQueryTests.Catalog()
        Dim query As New Query(cat, $"SELECT [Cliente], {column} FROM DATABASE [Ventas]")
        query.Predicates.FilterColumn(query.Columns.Last, True, op)
        Assert.Equal(expected, Rows(cat, query))
    End Sub

    ''' <summary>Also when the OR's predicates are switched off: the excluded value alone filters.</summary>
    <Theory>
    <InlineData(True, "Eva")>
    <InlineData(False, "Adela|Alba|Ana|Eva")>
    Public Sub TheGridsExclusionOfAValueNarrowsTheRowsOfAQueryWhoseFilterIsAnOr(enabled As Boolean, expected As String)
        Dim cat = CatalogQueryTests.Catalog()
        Dim query As New Query(cat, "SELECT [Cliente], [Ciudad] FROM DATABASE [Ventas] WHERE [Ciudad] = 'Sevilla' OR [Ciudad] = 'Lyon'")
        query.Predicates.Predicados.ToList.ForEach(Sub(p) p.IsEnabled = enabled)
        query.Predicates.FilterColumn(query.Columns.Last, "Sevilla", OperatorType.NOEquals)
        Assert.Equal(expected, Rows(cat, query))
    End Sub

    <Theory>
    <InlineData("[Madrileños] <> ([Ciudad] = 'Lyon')", "Adela|Alba|Ana|Eva")>
    <InlineData("[Madrileños] = (NOT [DesdeFebrero])", "Amparo|Ana|Andrés|Luis")>
    Public Sub AConditionItemComparedWithAConditionKeepsItsParentheses(condition As String, expected As String)
        Dim cat = CatalogQueryTests.Catalog()
        Dim query As New Query(cat, "SELECT [Cliente] FROM DATABASE [Ventas] WHERE " & condition)
        Assert.Equal(expected, Rows(cat, query))
    End Sub

    <Fact>
    Public Sub AQueryWhoseFilterIsAnOrSavedAsSdlAndReadBackKeepsTheOr()
        Dim cat = CatalogQueryTests.Catalog()
        Dim query As New Query(cat, "SELECT [Cliente] FROM DATABASE [Ventas] WHERE [Ciudad] = 'Lyon' OR ([Ciudad] = 'Madrid' AND [Cliente] LIKE 'Al%')")
        Dim read = query.SydadexSerialize.SydadexDeserialize(Of Query)
        read.Catalog = cat
        Assert.Equal("Alba|Eva", Rows(cat, read))
    End Sub

    <Fact>
    Public Sub AQueryWhoseOrFilterIsClearedIsSavedWithoutAFilterGroup()
        Dim query As New Query(CatalogQueryTests.Catalog(), "SELECT [Cliente] FROM DATABASE [Ventas] WHERE [Ciudad] = 'Lyon' OR [Ciudad] = 'Madrid'")
        query.ClearPredicates()
        Assert.DoesNotContain("PREDICATES", query.SydadexSerialize)
    End Sub
End Class

Imports System.Data
Imports ValmeZo

''' <summary>
''' Catalog queries typed as text, run on the PostgreSQL test database through ODBC: a window function
''' (an aggregate followed by OVER) next to a dimension reads the rows without grouping the query.
''' </summary>
<Collection("ODBC database")>
Public Class CatalogTypedFaultsTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub AWindowFunctionOfAPlainItemNextToADimensionDoesNotGroupTheQuery()
        Dim cat = CatalogQueryTests.Catalog()
        Dim sql = "SELECT [Ciudad], COUNT([Cliente]) OVER (PARTITION BY [Ciudad]) AS [Clientes] FROM DATABASE [Ventas]"
        Dim dt = cat.ExecuteQuery(New SydadexSqlExecutionRequest(New Query(cat, sql).SydadexSql, cat.EngineContext))
        Assert.Equal({"Lyon|1", "Madrid|3", "Sevilla|3"}, dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).Order)
    End Sub

End Class

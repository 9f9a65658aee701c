Imports System.Data
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' Catalog queries of the catalog query tests on the ODBC source, as a user types them: a WHERE of the
''' query editor with a null check or a text operator (CONTAINS).
''' </summary>
<Collection("ODBC database")>
Public Class CatalogProbeTests
    Inherits OdbcDatabaseTests

    <Theory>
    <InlineData("[Ciudad] IS NOT NULL AND [Ciudad] <> 'Madrid'", "Amparo|Andrés|Eva|Luis")>
    <InlineData("[Ciudad] CONTAINS ('adri')", "Adela|Alba|Ana")>
    Public Sub AQueryReadWithANullCheckOrATextOperatorRunsIt(where As String, expected As String)
        Dim cat = CatalogQueryTests.Catalog()
        Dim query As New Query(cat, $"SELECT [Cliente] FROM DATABASE [Ventas] WHERE {where}")
        Dim dt = cat.ExecuteQuery(New SydadexSqlExecutionRequest(query.SydadexSql, cat.EngineContext))
        Assert.Equal(expected, String.Join("|", dt.Rows.Cast(Of DataRow).Select(Function(r) r(0)).Order))
    End Sub
End Class

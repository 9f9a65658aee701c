Imports System.Data
Imports System.IO
Imports Sydadex.Etl
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>Catalog queries of the web tests' SQLite authors catalog, read through ODBC, as a user filters them.</summary>
Public Class SqliteCatalogProbeTests

    Private Shared Function Authors() As ICommonCatalog
        Dim cat = New CatalogFile(ApiClientRouteTests.AuthorsCatalogFile(Directory.CreateTempSubdirectory("sydadex-sqlite"), "library")).Catalog
        cat.DataSource.ExecuteNonQuery("INSERT INTO authors (Name) VALUES ('Borges'), ('Cortazar'), ('Onetti'), ('Arlt')", Nothing)
        Return cat
    End Function

    Private Shared Function Rows(cat As ICommonCatalog, query As Query) As String
        Return String.Join("|", cat.ExecuteQuery(New SydadexSqlExecutionRequest(query.SydadexSql, cat.EngineContext)).Rows.Cast(Of DataRow).
                                    Select(Function(r) r(0)).Order)
    End Function

    ''' <summary>
    ''' CONTAINS, written as LIKE CONCAT(...), and the empty value picked in the designer
    ''' (over the value as text, CONCAT(x, '')) run on SQLite, which has no CONCAT before 3.44; SQL Server's text keeps CONCAT.
    ''' </summary>
    <Theory>
    <InlineData("Author Name", OperatorType.Contains, "rt|ne", "Cortazar|Onetti")>
    <InlineData("Author Id", OperatorType.IsNotNullNiEmpty, Nothing, "Arlt|Borges|Cortazar|Onetti")>
    <InlineData("Author Name", OperatorType.NoEstaRelleno, Nothing, "")>
    Public Sub ATextFilterOrTheEmptyValueRunsOnSqlite(itemName As String, op As OperatorType, values As String, expected As String)
        Dim cat = Authors()
        Dim items = cat.AllBusinessItems.ToDictionary(Function(bi) bi.Name)
        Dim query As New Query(cat)
        query.Columns.AddColumna(items("Author Name"))
        Dim filter As New Predicate(New ObjetoFiltrado(items(itemName), If(values Is Nothing, {DBNull.Value}, values.Split("|"c).Cast(Of Object).ToArray)))
        filter.Operator = op
        query.Predicates.Predicados.Add(filter)
        Assert.Equal(expected, Rows(cat, query))
        Assert.Contains("CONCAT(", String.Join(vbLf, query.SydadexSql.Transpile({cat})))
    End Sub

End Class

Imports System.Data
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' Script and catalog query cases that ran before the language's latest mends: a CREATE TABLE with a last comma, as SQL Server
''' takes it, and a catalog query of the PostgreSQL test database ordered by an item that shares its name with a selected column.
''' </summary>
<Collection("ODBC database")>
Public Class LanguageRegressionTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub ACreateTableWithALastCommaReachesSqlServerAsWritten()
        Assert.Equal("CREATE TABLE t (Id int, Name varchar(10),)", String.Join(vbLf, "CREATE TABLE t (Id int, Name varchar(10),)".Transpile()))
    End Sub

    <Fact>
    Public Sub AnOrderByAnItemOfTheNameOfASelectedColumnOrdersByThatItem()
        Dim cat = CatalogQueryTests.Catalog()
        Dim cliente = cat.AllBusinessItems.Single(Function(bi) bi.Name = "Cliente")
        Dim pais = cat.AllBusinessItems.Single(Function(bi) bi.Name = "Pais")
        pais.Name = "Cliente"
        Dim sql = $"SELECT [Cliente]|[{cliente.Guid}], CALCULATE [Cliente] AS [Copia] FROM DATABASE [Ventas] " &
                  $"ORDER BY [Cliente]|[{pais.Guid}] DESC, [Cliente]|[{cliente.Guid}]"
        Dim dt = cat.ExecuteQuery(New SydadexSqlExecutionRequest(sql, cat.EngineContext))
        Assert.Equal("Eva Adela Alba Amparo Ana Andrés Luis", String.Join(" ", dt.Rows.Cast(Of DataRow).Select(Function(r) r(0))))
    End Sub

End Class

Imports System.Data.Odbc
Imports System.IO
Imports Sydadex.Etl
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' The type of a business item is read from the source once per query and kept for the process, while
''' the web host serves its pages and clients from many threads at once.
''' </summary>
Public Class ItemTypeCacheTests

    ''' <summary>
    ''' Clients of one catalog generated at once on several threads all give the column's type (none falls
    ''' back to Object because another thread stored the type first).
    ''' </summary>
    <Fact>
    Public Sub ClientsGeneratedAtOnceAllGetTheTypeOfTheColumn()
        Dim root = Directory.CreateTempSubdirectory("sydadex-typecache")
        Dim connection = "Driver=SQLite3;Database=" & Path.Combine(root.FullName, "shop.db")
        Using conn As New OdbcConnection(connection), cmd As New OdbcCommand("CREATE TABLE items (Id INTEGER PRIMARY KEY AUTOINCREMENT, Name varchar(50))", conn)
            conn.Open() : cmd.ExecuteNonQuery()
        End Using
        Dim catalog As New CommonCatalog With {
            .Name = "shop" & Guid.NewGuid.ToString("N"), .Dialect = SqlDialect.Ansi, .DataSource = New DatasourceGeneric With {.ConnectionString = connection, .Dialect = SqlDialect.Ansi},
            .Tables = New List(Of ITable) From {New CommonTable With {.TableName = "items", .PkColumns = {"Id"}, .TableColumns = {New CommonTableColumn With {.Name = "Id", .DataType = "int", .IsPk = True}}}},
            .Items = {New CommonBusinessItem With {.Name = "Item Id", .Guid = "ItemId", .Definition = "items.Id".ToExpression}},
            .ApiResourceRoot = New ApiResource With {.Path = "", .Items = {New ApiResource With {.Path = "items", .AllowGET = True, .Table = "items",
                .Data = New ApiData With {.Name = "Items", .DirectoryKind = ApiDirectoryKind.ObjectArray, .EntityName = "Item", .Items = {New ApiData With {.Name = "Id", .Expression = "[Item Id]".ToExpression}}}}}}}
        Dim catalogFile As New FileInfo(Path.Combine(root.FullName, "shop.catalog"))
        File.WriteAllText(catalogFile.FullName, catalog.SydadexSerialize)

        Dim codes = Enumerable.Range(0, 8).AsParallel.WithDegreeOfParallelism(8).
            Select(Function(i) New ApiService(New CatalogFile(catalogFile).Catalog).GenerateClientCode(GeneratorLanguages.VisualBasic)).ToList
        root.Delete(True)
        Assert.All(codes, Sub(code) Assert.Contains("Property Id As Int32?", code))
    End Sub

End Class

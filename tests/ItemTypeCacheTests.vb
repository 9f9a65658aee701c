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
        Dim catalogFile = ApiClientRouteTests.AuthorsCatalogFile(root, "library" & Guid.NewGuid.ToString("N"))

        Dim codes = Enumerable.Range(0, 8).AsParallel.WithDegreeOfParallelism(8).
            Select(Function(i) New ApiService(New CatalogFile(catalogFile).Catalog).GenerateClientCode(GeneratorLanguages.VisualBasic)).ToList
        root.Delete(True)
        Assert.All(codes, Sub(code) Assert.Contains("Property Id As Int32?", code))
    End Sub

End Class

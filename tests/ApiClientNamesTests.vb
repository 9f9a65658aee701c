Imports System.IO
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.VisualBasic
Imports Sydadex.Etl
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>The functions and types of the generated clients, the VB one compiled here, over a SQLite database read through ODBC.</summary>
Public Class ApiClientNamesTests

    ''' <summary>The CatalogUserApiService of the VB client generated for api and compiled here, for a user; the client must compile.</summary>
    Private Shared Function Client(api As ApiService) As Object
        Dim references = AppDomain.CurrentDomain.GetAssemblies.Where(Function(a) Not a.IsDynamic AndAlso a.Location <> "").
            Select(Function(a) MetadataReference.CreateFromFile(a.Location))
        Dim compilation = VisualBasicCompilation.Create("NamesClient",
            {VisualBasicSyntaxTree.ParseText(api.GenerateClientCode(GeneratorLanguages.VisualBasic))}, references,
            New VisualBasicCompilationOptions(OutputKind.DynamicallyLinkedLibrary,
                globalImports:={"System", "System.Collections.Generic", "ValmeZo", "Sydadex.Sql"}.Select(Function(n) GlobalImport.Parse(n))))
        Using stream As New MemoryStream
            Assert.Empty(compilation.Emit(stream).Diagnostics.Where(Function(d) d.Severity = DiagnosticSeverity.Error).Select(Function(d) d.GetMessage))
            Return Activator.CreateInstance(Reflection.Assembly.Load(stream.ToArray).GetType("Sydadex.API.Library.CatalogUserApiService"),
                api, New AuthenticatedUser With {.Username = "ana"})
        End Using
    End Function

    ''' <summary>
    ''' Two resources of one entity that both allow PUT and DELETE (authors/:id and authors/byname/:name) give
    ''' functions named by their data, as GET functions are, so the client compiles and each resource is called.
    ''' </summary>
    <Fact>
    Public Sub TwoWritableResourcesOfOneEntityEachGetTheirFunctions()
        Dim root = Directory.CreateTempSubdirectory("sydadex-apinames")
        Dim catalog = New CatalogFile(ApiClientRouteTests.AuthorsCatalogFile(root, "library")).Catalog
        Dim resource = Function(path As String, name As String, predicate As String) CType(New ApiResource With {.Path = path,
            .AllowGET = True, .AllowPUT = True, .AllowDELETE = True, .Table = "authors",
            .Data = New ApiData With {.Name = name, .DirectoryKind = ApiDirectoryKind.Object, .ReferencedEntityName = "Author",
                .Predicate = predicate.ToExpression}}, IApiResource)
        CType(CType(catalog.ApiResourceRoot, ApiResource).Items.Single, ApiResource).Items = {resource(":id#Number", "Author", "[Author Id] = @id"),
            resource("byname/:name", "AuthorByName", "[Author Name] = @name")}
        Dim api As New ApiService(catalog)
        api.Catalog.DataSource.ExecuteNonQuery("INSERT INTO authors (Name) VALUES ('Borges'), ('Cortazar'), ('Onetti')", Nothing)
        Dim service = Client(api)
        Dim renamed = service.GetAuthorByName("Cortazar")
        renamed.Name = "Julio Cortazar"
        Assert.Equal("PUT executed.", CStr(service.UpdateAuthorByName("Cortazar", renamed)))
        Assert.Equal("DELETE executed.", CStr(service.DeleteAuthorByName("Onetti")))
        renamed = service.GetAuthor("1")
        renamed.Name = "Jorge Luis Borges"
        Assert.Equal("PUT executed.", CStr(service.UpdateAuthor("1", renamed)))
        Assert.Equal("1 Jorge Luis Borges, 2 Julio Cortazar",
            api.Catalog.DataSource.ExecuteScalar(Of String)("SELECT group_concat(Id || ' ' || Name, ', ') FROM authors"))
        root.Delete(True)
    End Sub

    ''' <summary>
    ''' An array of scalars (the names) and a dictionary (name to id) in an entity are typed as such in the
    ''' TypeScript client, not ???, and read by the VB client, not taken for classes of their own.
    ''' </summary>
    <Fact>
    Public Sub ArraysAndDictionariesOfAnEntityAreTypedInTheClients()
        Dim root = Directory.CreateTempSubdirectory("sydadex-apikinds")
        Dim catalog = New CatalogFile(ApiClientRouteTests.AuthorsCatalogFile(root, "library")).Catalog
        Dim item = Function(name As String, definition As String) CType(New ApiData With {.Name = name,
            .Expression = definition.ToExpression(catalog)}, IApiData)
        CType(catalog.ApiResourceRoot, ApiResource).Items = {New ApiResource With {.Path = "shelf", .AllowGET = True, .Table = "authors",
            .Data = New ApiData With {.Name = "Shelf", .DirectoryKind = ApiDirectoryKind.Object, .EntityName = "Shelf", .Items = {
            New ApiData With {.Name = "Names", .DirectoryKind = ApiDirectoryKind.Array, .Items = {item("Name", "[Author Name]")}},
            New ApiData With {.Name = "Ids", .DirectoryKind = ApiDirectoryKind.Dictionary,
                .Expression = "[Author Name]".ToExpression(catalog), .Items = {item("Id", "[Author Id]")}}}}}}
        Dim api As New ApiService(catalog)
        api.Catalog.DataSource.ExecuteNonQuery("INSERT INTO authors (Name) VALUES ('Borges'), ('Cortazar')", Nothing)
        Dim typeScript = api.GenerateClientCode(GeneratorLanguages.TypeScript)
        Assert.Contains("Names: Array<string>", typeScript)
        Assert.Contains("Ids: Record<string, number | null>", typeScript)
        Dim shelf = Client(api).GetShelf()
        Assert.Equal({"Borges", "Cortazar"}, CType(shelf.Names, IEnumerable(Of String)))
        Assert.Equal(2, shelf.Ids("Cortazar"))
        root.Delete(True)
    End Sub

    ''' <summary>
    ''' A dictionary (name to id) and a scalar (an author's name) resource named as entities get client functions
    ''' that the generated VB client has, typed as the values they give.
    ''' </summary>
    <Fact>
    Public Sub DictionaryAndScalarResourcesAreReadByTheGeneratedClient()
        Dim root = Directory.CreateTempSubdirectory("sydadex-apivalues")
        Dim catalog = New CatalogFile(ApiClientRouteTests.AuthorsCatalogFile(root, "library")).Catalog
        Dim item = Function(n As String, definition As String) CType(New ApiData With {.Name = n, .Expression = definition.ToExpression(catalog)}, IApiData)
        Dim ids As New ApiData With {.Name = "Ids", .DirectoryKind = ApiDirectoryKind.Dictionary, .EntityName = "Ids",
                                     .Expression = "[Author Name]".ToExpression(catalog), .Items = {item("Id", "[Author Id]")}}
        Dim authorName As New ApiData With {.Name = "AuthorName", .DirectoryKind = ApiDirectoryKind.Scalar, .EntityName = "AuthorName",
                                            .Predicate = "[Author Id] = @id".ToExpression(catalog), .Items = {item("Name", "[Author Name]")}}
        CType(catalog.ApiResourceRoot, ApiResource).Items = {
            New ApiResource With {.Path = "ids", .AllowGET = True, .Table = "authors", .Data = ids},
            New ApiResource With {.Path = "name/:id#Number", .AllowGET = True, .Table = "authors", .Data = authorName}}
        Dim api As New ApiService(catalog)
        api.Catalog.DataSource.ExecuteNonQuery("INSERT INTO authors (Name) VALUES ('Borges'), ('Cortazar')", Nothing)
        Dim service = Client(api)
        Assert.Equal(2, service.GetIds()("Cortazar"))
        Assert.Equal("Cortazar", CStr(service.GetAuthorName("2")))
        root.Delete(True)
    End Sub

    ''' <summary>A data item named as a reserved word in lower case (date) is escaped, so the VB client compiles.</summary>
    <Fact>
    Public Sub AReservedWordInLowerCaseIsEscapedInTheVisualBasicClient()
        Dim root = Directory.CreateTempSubdirectory("sydadex-apiwords")
        Dim catalog = New CatalogFile(ApiClientRouteTests.AuthorsCatalogFile(root, "library")).Catalog
        CType(CType(catalog.ApiResourceRoot, ApiResource).Items.Single, ApiResource).Data = New ApiData With {.Name = "Authors",
            .DirectoryKind = ApiDirectoryKind.ObjectArray, .EntityName = "Author",
            .Items = {New ApiData With {.Name = "date", .Expression = "[Author Name]".ToExpression(catalog)}}}
        Client(New ApiService(catalog))
        root.Delete(True)
    End Sub

    ''' <summary>A node of a tree, whose parent is a node too.</summary>
    Public Class TreeNode
        Public Property Name As String
        Public Property Parent As TreeNode
    End Class

    Public Class Tree
        Public Property Root As TreeNode
    End Class

    ''' <summary>A type that holds itself is written by its name in its own interface, and as any where another type holds it.</summary>
    <Fact>
    Public Sub ATypeThatHoldsItselfEndsInTheTypeScriptInterface()
        Assert.Contains("Parent: TreeNode", LanguageGenerator.Create(GeneratorLanguages.TypeScript).GetClassDefinition(GetType(TreeNode)))
        Assert.Contains("Parent: any", LanguageGenerator.Create(GeneratorLanguages.TypeScript).GetClassDefinition(GetType(Tree)))
    End Sub

End Class

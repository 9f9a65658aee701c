Imports System.IO
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.VisualBasic
Imports Sydadex.Etl
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>Bad route values, resources of values and resource authorizations of the catalog API over a SQLite database read through ODBC.</summary>
Public Class ApiFaultsTests
    Implements IClassFixture(Of ApiServiceFixture)

    Private ReadOnly Fixture As ApiServiceFixture

    Public Sub New(fixture As ApiServiceFixture)
        Me.Fixture = fixture
    End Sub

    ''' <summary>A route value that does not parse as its type (abc for :id#Number) is a route not found, not a FormatException.</summary>
    <Fact>
    Public Sub ARouteValueThatDoesNotParseIsARouteNotFound()
        Assert.Throws(Of RouteNotFoundApiException)(Sub() Fixture.Api.Get("authors/abc", New AuthenticatedUser With {.Username = "ana"}))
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
        Dim references = AppDomain.CurrentDomain.GetAssemblies.Where(Function(a) Not a.IsDynamic AndAlso a.Location <> "").
                                                               Select(Function(a) MetadataReference.CreateFromFile(a.Location))
        Dim globals = {"System", "System.Collections.Generic", "ValmeZo", "Sydadex.Sql"}.Select(Function(n) GlobalImport.Parse(n))
        Dim options As New VisualBasicCompilationOptions(OutputKind.DynamicallyLinkedLibrary, globalImports:=globals)
        Dim code = VisualBasicSyntaxTree.ParseText(api.GenerateClientCode(GeneratorLanguages.VisualBasic))
        Using stream As New MemoryStream
            Assert.Empty(VisualBasicCompilation.Create("ValuesClient", {code}, references, options).Emit(stream).Diagnostics.
                                                Where(Function(d) d.Severity = DiagnosticSeverity.Error).Select(Function(d) d.GetMessage))
            Dim client = Activator.CreateInstance(Reflection.Assembly.Load(stream.ToArray).GetType("Sydadex.API.Library.CatalogUserApiService"),
                                                  api, New AuthenticatedUser With {.Username = "ana"})
            Assert.Equal(2, client.GetIds()("Cortazar"))
            Assert.Equal("Cortazar", CStr(client.GetAuthorName("2")))
        End Using
        root.Delete(True)
    End Sub

    ''' <summary>The authorizations of a resource are applied: a user they do not let read it is refused as an unauthorized catalog is.</summary>
    <Fact>
    Public Sub AResourceRefusesAUserItsAuthorizationsDoNotAllow()
        Dim authors = CType(CType(Fixture.Api.Catalog.ApiResourceRoot, ApiResource).Items.First, ApiResource)
        authors.Authorizations = {New Authorization("ana", AccessType.R)}
        Assert.Equal("Borges", CStr(Fixture.Api.Get("authors/1", New AuthenticatedUser With {.Username = "ana"})("Name")))
        Assert.Throws(Of CatalogNotAuthorizedException)(Sub() Fixture.Api.Get("authors/1", New AuthenticatedUser With {.Username = "bob"}))
        authors.Authorizations = Nothing
    End Sub

    <Fact>
    Public Sub AUserAResourceLetsReadAndWriteReadsIt()
        Dim authors = CType(CType(Fixture.Api.Catalog.ApiResourceRoot, ApiResource).Items.First, ApiResource)
        authors.Authorizations = {New Authorization("ana", AccessType.RW)}
        Try
            Assert.Equal("Borges", CStr(Fixture.Api.Get("authors/1", New AuthenticatedUser With {.Username = "ana"})("Name")))
        Finally
            authors.Authorizations = Nothing
        End Try
    End Sub

End Class

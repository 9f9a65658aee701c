Imports System.IO
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.VisualBasic
Imports Sydadex.Etl
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>The functions of the generated VB client, compiled here, over a SQLite database read through ODBC.</summary>
Public Class ApiClientNamesTests

    ''' <summary>
    ''' Two resources of one entity that both allow PUT and DELETE (authors/:id and authors/byname/:name) give
    ''' functions named by their data, as GET functions are, so the client compiles and each resource is called.
    ''' </summary>
    <Fact>
    Public Sub TwoWritableResourcesOfOneEntityEachGetTheirFunctions()
        Dim root = Directory.CreateTempSubdirectory("sydadex-apinames")
        Dim catalog = New CatalogFile(ApiClientRouteTests.AuthorsCatalogFile(root, "library")).Catalog
        Dim resource = Function(path As String, name As String, predicate As String) CType(New ApiResource With {.Path = path, .AllowGET = True, .AllowPUT = True, .AllowDELETE = True, .Table = "authors",
            .Data = New ApiData With {.Name = name, .DirectoryKind = ApiDirectoryKind.Object, .ReferencedEntityName = "Author", .Predicate = predicate.ToExpression}}, IApiResource)
        CType(CType(catalog.ApiResourceRoot, ApiResource).Items.Single, ApiResource).Items = {resource(":id#Number", "Author", "[Author Id] = @id"), resource("byname/:name", "AuthorByName", "[Author Name] = @name")}
        Dim api As New ApiService(catalog)
        Dim references = AppDomain.CurrentDomain.GetAssemblies.Where(Function(a) Not a.IsDynamic AndAlso a.Location <> "").Select(Function(a) MetadataReference.CreateFromFile(a.Location))
        Dim compilation = VisualBasicCompilation.Create("NamesClient", {VisualBasicSyntaxTree.ParseText(api.GenerateClientCode(GeneratorLanguages.VisualBasic))}, references,
            New VisualBasicCompilationOptions(OutputKind.DynamicallyLinkedLibrary, globalImports:={"System", "System.Collections.Generic", "ValmeZo", "Sydadex.Sql"}.Select(Function(n) GlobalImport.Parse(n))))
        Using stream As New MemoryStream
            Assert.Empty(compilation.Emit(stream).Diagnostics.Where(Function(d) d.Severity = DiagnosticSeverity.Error).Select(Function(d) d.GetMessage))
            Dim client = Reflection.Assembly.Load(stream.ToArray)
            Dim service As Object = Activator.CreateInstance(client.GetType("Sydadex.API.Library.CatalogUserApiService"), api, New AuthenticatedUser With {.Username = "ana"})
            For Each writer In {"Borges", "Cortazar", "Onetti"}
                Dim author As Object = Activator.CreateInstance(client.GetType("Sydadex.API.Library.Author"))
                author.Name = writer
                service.InsertAuthor(author)
            Next
            Dim renamed = service.GetAuthorByName("Cortazar")
            renamed.Name = "Julio Cortazar"
            Assert.Equal("PUT executed.", CStr(service.UpdateAuthorByName("Cortazar", renamed)))
            Assert.Equal("DELETE executed.", CStr(service.DeleteAuthorByName("Onetti")))
            renamed = service.GetAuthor("1")
            renamed.Name = "Jorge Luis Borges"
            Assert.Equal("PUT executed.", CStr(service.UpdateAuthor("1", renamed)))
        End Using
        Assert.Equal("1 Jorge Luis Borges, 2 Julio Cortazar", api.Catalog.DataSource.ExecuteScalar(Of String)("SELECT group_concat(Id || ' ' || Name, ', ') FROM authors"))
        root.Delete(True)
    End Sub

End Class

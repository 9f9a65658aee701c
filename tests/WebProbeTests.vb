Imports System.Data.Odbc
Imports System.IO
Imports System.Net
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.VisualBasic
Imports Sydadex.Etl
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' The generated VB client of a catalog's API, compiled here, over a SQLite database read through ODBC, and the
''' links of a site's CML pages.
''' </summary>
Public Class WebProbeTests

    ''' <summary>A POST to an array resource (authors) returns the String of the service, as the client's other verbs do.</summary>
    <Fact>
    Public Sub TheGeneratedClientInsertsThroughAnArrayResource()
        Dim root = Directory.CreateTempSubdirectory("sydadex-apiprobe")
        Dim api As New ApiService(New CatalogFile(ApiClientRouteTests.AuthorsCatalogFile(root, "library")).Catalog)
        Dim references = AppDomain.CurrentDomain.GetAssemblies.Where(Function(a) Not a.IsDynamic AndAlso a.Location <> "").Select(Function(a) MetadataReference.CreateFromFile(a.Location))
        Dim compilation = VisualBasicCompilation.Create("ProbeClient", {VisualBasicSyntaxTree.ParseText(api.GenerateClientCode(GeneratorLanguages.VisualBasic))}, references,
            New VisualBasicCompilationOptions(OutputKind.DynamicallyLinkedLibrary, globalImports:={"System", "System.Collections.Generic", "ValmeZo", "Sydadex.Sql"}.Select(Function(n) GlobalImport.Parse(n))))
        Using stream As New MemoryStream
            Assert.True(compilation.Emit(stream).Success)
            Dim client = Reflection.Assembly.Load(stream.ToArray)
            Dim service As Object = Activator.CreateInstance(client.GetType("Sydadex.API.Library.CatalogUserApiService"), api, New AuthenticatedUser With {.Username = "ana"})
            Dim author As Object = Activator.CreateInstance(client.GetType("Sydadex.API.Library.Author"))
            author.Name = "O'Neill `x`"
            Assert.Equal("POST executed.", CStr(service.InsertAuthor(author)))
        End Using
        Assert.Equal("1 O'Neill `x`", api.Catalog.DataSource.ExecuteScalar(Of String)("SELECT Id || ' ' || Name FROM authors"))
        root.Delete(True)
    End Sub

    ''' <summary>A link to a route page whose value is percent-encoded (Cádiz) is a path, not an expression.</summary>
    <Fact>
    Public Sub ALinkWithAnEncodedRouteValueIsAPath()
        Dim site = Directory.CreateTempSubdirectory("sydadex-linkprobe")
        File.WriteAllText(Path.Combine(site.FullName, "directory.config"), $"---{vbLf}IsWebDirectory=TRUE{vbLf}---{vbLf}")
        File.WriteAllText(Path.Combine(site.FullName, "index.cxml"), "<div><a href=""river/C%C3%A1diz.html"">Cádiz</a></div>")
        Dim response = New SiteRouter(site).GetResponse(New ServerRequest(New Uri("http://127.0.0.1/index.html"), New AuthenticatedUser))
        site.Delete(True)
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Assert.Equal("river/C%C3%A1diz.html", XElement.Parse(response.Content.ReadAsStringAsync.Result).Element("a").Attribute("href").Value)
    End Sub

    ''' <summary>A protocol-relative link (//host/path) gives its path, query and anchor.</summary>
    <Fact>
    Public Sub AProtocolRelativeLinkGivesItsPathQueryAndAnchor()
        Assert.Equal("/docs/a.html?x=1#top", "//cdn.example/docs/a.html?x=1#top".ToUri.GetPathQueryAndAnchor)
    End Sub

    ''' <summary>A query value is added to a protocol-relative link, which stays protocol-relative.</summary>
    <Fact>
    Public Sub AQueryValueIsAddedToAProtocolRelativeLink()
        Assert.Equal("//cdn.example/docs/a.html?k=v", "//cdn.example/docs/a.html".ToUri.AddQuery("k", "v").ToString)
    End Sub

    ''' <summary>A protocol-relative link names no drive, so it is no file location.</summary>
    <Fact>
    Public Sub AProtocolRelativeLinkIsNoFileLocation()
        Assert.Null("//cdn.example/docs/a.html".ToUri.ToLocation)
    End Sub

    ''' <summary>A page joined to a protocol-relative folder keeps the folder's host.</summary>
    <Fact>
    Public Sub APageJoinedToAProtocolRelativeFolderKeepsItsHost()
        Assert.Equal("//cdn.example/docs/a.html", "//cdn.example/docs".ToUri.CombineUrl("a.html").ToString)
    End Sub

    ''' <summary>A page name without a leading slash makes a request for that page.</summary>
    <Fact>
    Public Sub APageNameMakesARequestForThePage()
        Assert.Equal("/a.html", "a.html".ToUri.ToHttpContext("test", Net.Http.HttpMethod.Get).Request.Path.Value)
    End Sub

End Class

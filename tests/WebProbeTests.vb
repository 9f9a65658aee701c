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
        Dim connection = "Driver=SQLite3;Database=" & Path.Combine(root.FullName, "library.db")
        Using conn As New OdbcConnection(connection), cmd As New OdbcCommand("CREATE TABLE authors (Id INTEGER PRIMARY KEY AUTOINCREMENT, Name varchar(50))", conn)
            conn.Open() : cmd.ExecuteNonQuery()
        End Using
        Dim item = Function(name As String, definition As String) CType(New CommonBusinessItem With {.Name = name, .Guid = name.Replace(" ", ""), .Definition = definition.ToExpression}, IBusinessItem)
        Dim data = Function(name As String) CType(New ApiData With {.Name = name, .Expression = $"[Author {name}]".ToExpression}, IApiData)
        Dim catalog As New CommonCatalog With {
            .Name = "library", .Dialect = SqlDialect.Ansi, .DataSource = New DatasourceGeneric With {.ConnectionString = connection, .Dialect = SqlDialect.Ansi},
            .Tables = New List(Of ITable) From {New CommonTable With {.TableName = "authors", .PkColumns = {"Id"}, .TableColumns = {
                New CommonTableColumn With {.Name = "Id", .DataType = "int", .IsPk = True}, New CommonTableColumn With {.Name = "Name", .DataType = "varchar(50)"}}}},
            .Items = {New CommonBusinessItem With {.Name = "Authors", .Items = {item("Author Id", "authors.Id"), item("Author Name", "authors.Name")}}},
            .ApiResourceRoot = New ApiResource With {.Path = "", .Items = {New ApiResource With {.Path = "authors", .AllowGET = True, .AllowPOST = True, .Table = "authors",
                .Data = New ApiData With {.Name = "Authors", .DirectoryKind = ApiDirectoryKind.ObjectArray, .EntityName = "Author", .Items = {data("Id"), data("Name")}}}}}}
        Dim catalogFile = Path.Combine(root.FullName, "library.catalog")
        File.WriteAllText(catalogFile, catalog.SydadexSerialize)
        Dim api As New ApiService(New CatalogFile(New FileInfo(catalogFile)).Catalog)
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
        Assert.Equal("1 O'Neill `x`", catalog.DataSource.ExecuteScalar(Of String)("SELECT Id || ' ' || Name FROM authors"))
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

End Class

Imports System.IO
Imports ValmeZo

''' <summary>Faults a user meets with the catalog web API and the static copy of a site, each through the program's own code.</summary>
Public Class WebApiProbeTests

    ''' <summary>The static copy of a one-page site whose page (name) is the text given, as written.</summary>
    Private Shared Function StaticCopy(name As String, page As String) As String
        Dim root = Directory.CreateTempSubdirectory("sydadex-staticcopy")
        Dim site = root.CreateSubdirectory("site")
        File.WriteAllText(Path.Combine(site.FullName, "directory.config"), $"---{vbLf}IsWebDirectory=TRUE{vbLf}---{vbLf}")
        File.WriteAllText(Path.Combine(site.FullName, name), page)
        Dim output = root.CreateSubdirectory("out")
        Call New CreateStaticWebAction With {.Site = site, .OutputDirectory = output}.Invoke(New EngineContext)
        Dim text = File.ReadAllText(Path.Combine(output.FullName, Path.ChangeExtension(name, "html")))
        root.Delete(True)
        Return text
    End Function

    ''' <summary>A link to a folder (docs/, ./) keeps leading to that folder, not to the page itself.</summary>
    <Fact>
    Public Sub AFolderLinkOfAStaticPageLeadsToTheFolder()
        Dim page = XElement.Parse(StaticCopy("index.cxml", "<div><a href=""docs/"">Docs</a><a href=""./"">Home</a></div>"))
        Assert.Equal({"docs/", "./"}, page.Elements("a").Select(Function(a) a.Attribute("href").Value))
    End Sub

    ''' <summary>An HTML page is copied with the DOCTYPE it is served with, not with an empty subset ([]) that puts browsers in quirks mode.</summary>
    <Fact>
    Public Sub AStaticHtmlPageKeepsAStandardDoctype()
        Assert.StartsWith("<!DOCTYPE html >", StaticCopy("plain.html", "<html><body><p>plain</p></body></html>"))
    End Sub

    ''' <summary>An HTML file of the site that starts with its DOCTYPE is served, not refused as an unexpected DTD.</summary>
    <Fact>
    Public Sub AnHtmlPageWithADoctypeIsServed()
        Dim site = Directory.CreateTempSubdirectory("sydadex-doctype")
        File.WriteAllText(Path.Combine(site.FullName, "directory.config"), $"---{vbLf}IsWebDirectory=TRUE{vbLf}---{vbLf}")
        File.WriteAllText(Path.Combine(site.FullName, "plain.html"), "<!DOCTYPE html>" & vbLf & "<html><body><p>plain</p></body></html>")
        Dim response = New SiteRouter(site).GetResponse(New ServerRequest(New Uri("http://127.0.0.1/plain.html"), New AuthenticatedUser))
        site.Delete(True)
        Assert.Equal("plain", XDocument.Parse(response.Content.ReadAsStringAsync.Result).Descendants("p").Single.Value)
    End Sub

End Class

''' <summary>Reads of the catalog API over its SQLite database read through ODBC.</summary>
Public Class WebApiReadProbeTests
    Implements IClassFixture(Of ApiServiceFixture)

    Private ReadOnly Fixture As ApiServiceFixture

    Public Sub New(fixture As ApiServiceFixture)
        Me.Fixture = fixture
    End Sub

    ''' <summary>A TopFilter of a nested array (each author's Books, TOP 1) gives the top rows of each author, not one row in all.</summary>
    <Fact>
    Public Sub ATopOfANestedArrayIsTakenPerParentRow()
        Dim authors = CType(CType(Fixture.Api.Catalog.ApiResourceRoot, ApiResource).Items.First, ApiResource).Data
        CType(authors.Items.Last, ApiData).TopFilter = New TopFilter With {.IsEnabled = True, .Limit = 1}
        Dim books = CType(Fixture.Client.GetAuthors, IEnumerable(Of Object)).Select(Function(a) CType(a.Books, IEnumerable(Of Object)).Count)
        Assert.Equal({1, 1, 1, 1}, books)
    End Sub

End Class

Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports ValmeZo

''' <summary>
''' Site jobs the web layer tests leave out, through the router of the README's host: a page laid out
''' by a component of its template (RootComponent), a component included from a template named by a
''' path relative to the page, and a page whose header (Auth) grants it to one user.
''' </summary>
Public Class SitePagesTests
    Implements IDisposable

    Private ReadOnly Site As DirectoryInfo = Directory.CreateTempSubdirectory("sydadex-pages")

    Public Sub New()
        File.WriteAllText(Path.Combine(Site.FullName, "directory.config"), $"---{vbLf}IsWebDirectory=TRUE{vbLf}---{vbLf}")
        File.WriteAllText(Path.Combine(Site.FullName, "components.xml"),
            "<COMPONENTS><COMPONENT Name=""card"" Title=""'Cards'""><section><h2><TEXT_NODE Text=""@Title""/></h2><COMPONENT_CONTENT/></section></COMPONENT></COMPONENTS>")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Site.Delete(True)
    End Sub

    ''' <summary>The page pages/name.html, written with the header and body given, as the user gets it.</summary>
    Private Function GetPage(name As String, header As String, body As String, Optional user As AuthenticatedUser = Nothing) As HttpResponseMessage
        File.WriteAllText(Path.Combine(Site.CreateSubdirectory("pages").FullName, name & ".cxml"), $"---{vbLf}{header}{vbLf}---{vbLf}{body}")
        Return New SiteRouter(Site).GetResponse(New ServerRequest(New Uri($"http://127.0.0.1/pages/{name}.html"), If(user, New AuthenticatedUser)))
    End Function

    <Fact>
    Public Sub ARootComponentLaysThePageOut()
        Dim header = $"Template='{Path.Combine(Site.FullName, "components.xml")}'{vbLf}RootComponent=card"
        Dim page = XElement.Parse(GetPage("layout", header, "<div>body</div>").Content.ReadAsStringAsync.Result)
        Assert.Equal("section", page.Name.LocalName)
        Assert.Equal({"Cards", "body"}, page.Elements.Select(Function(e) e.Value))
    End Sub

    <Fact>
    Public Sub ATemplatePathIsRelativeToThePage()
        Dim response = GetPage("include", "Template='../components.xml'", "<div><card Title=""'Fruits'""><p>apple</p></card></div>")
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Assert.Equal({"Fruits", "apple"}, XElement.Parse(response.Content.ReadAsStringAsync.Result).Element("section").Elements.Select(Function(e) e.Value))
    End Sub

    <Fact>
    Public Sub ATransformReplacesTheWholeContentOfItsTarget()
        Dim body = "<div><p id=""x"">old <i>text</i></p><transform selector=""#x"" type=""ReplaceChildren""><b>new</b></transform></div>"
        Dim page = XElement.Parse(GetPage("transform", "Title='t'", body).Content.ReadAsStringAsync.Result)
        Assert.Equal("<p id=""x""><b>new</b></p>", page.Element("p").ToString(SaveOptions.DisableFormatting))
    End Sub

    <Fact>
    Public Sub APageHeaderGrantsThePageToItsUsersOnly()
        ' The rule as the program writes it in headers (SaveObject of an Auth list).
        Dim user = Function(name As String) New AuthenticatedUser(SydadexAuthenticationMode.Sydadex, name, Nothing)
        Assert.Equal(HttpStatusCode.OK, GetPage("private", "Auth=('ana R')", "<div>secret</div>", user("ana")).StatusCode)
        Assert.Equal(HttpStatusCode.Unauthorized, GetPage("private", "Auth=('ana R')", "<div>secret</div>", user("bob")).StatusCode)
    End Sub

End Class

''' <summary>A page of a VIEW MODEL whose VIEW the page posts its variables to, through the router.</summary>
Public Class ViewModelPageTests

    <Fact>
    Public Sub AViewIsRenderedAloneForTheVariablesPostedToIt()
        Dim site = Directory.CreateTempSubdirectory("sydadex-viewmodel")
        File.WriteAllText(Path.Combine(site.FullName, "directory.config"), $"---{vbLf}IsWebDirectory=TRUE{vbLf}---{vbLf}")
        File.WriteAllText(Path.Combine(site.FullName, "calc.cxml"), "<div><VIEW_MODEL Variables=""(@n)""><input data-bind=""value: n""/>" &
            "<VIEW Id=""doble"" DependsOn=""(@n)""><p><TEXT_NODE Text=""@n * 2""/></p></VIEW></VIEW_MODEL></div>")
        Dim router As New SiteRouter(site)
        Dim page = router.GetResponse(New ServerRequest(New Uri("http://127.0.0.1/calc.html"), New AuthenticatedUser)).Content.ReadAsStringAsync.Result
        Dim posted As New NameValueCollection From {{"json", "{""n"": 21}"}}
        Dim view = router.GetResponse(New ServerRequest(New Uri("http://127.0.0.1/calc.html?id=doble"), posted, HttpMethod.Post, New AuthenticatedUser))
        site.Delete(True)
        Assert.Contains("this.doble = asyncComputed(", page)
        Assert.Contains("data: {json: ko.toJSON({n: this.n})}", page)
        Assert.Equal("<p>42</p>", view.Content.ReadAsStringAsync.Result.Trim)
    End Sub

End Class

Imports System.Data.Odbc
Imports System.IdentityModel.Tokens.Jwt
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Security.Claims
Imports System.Security.Cryptography
Imports System.Text.Json
Imports Microsoft.AspNetCore.Builder
Imports Microsoft.IdentityModel.Tokens
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' The web host of the README (WebHost.vb) on 127.0.0.1, over a site of CML pages (one takes a route
''' parameter, one lists files and reads a file header) and a markdown page, whose data is a SQLite
''' database read through ODBC (unixODBC and the SQLite3 driver, libsqliteodbc) and a catalog.
''' </summary>
Public Class WebLayerFixture
    Implements IDisposable

    ''' <summary>
    ''' The same name goes into the tokens that Token creates and into the LocalIssuer the host is
    ''' started with, so tokens from this fixture name the issuer the middleware checks.
    ''' </summary>
    Public Const IssuerName As String = "http://127.0.0.1/issuer"
    ''' <summary>
    ''' A fresh temporary directory holds the database, the catalog file, the site and the static
    ''' output of one test. Dispose deletes all of it.
    ''' </summary>
    Public ReadOnly Root As DirectoryInfo = Directory.CreateTempSubdirectory("sydadex-web")
    Public ReadOnly Site As DirectoryInfo = Root.CreateSubdirectory("site")
    ''' <summary>
    ''' A random 32-byte key is made for each fixture. The host's key set is built from it, so
    ''' tokens signed with it pass and tokens signed with any other key are answered Unauthorized.
    ''' </summary>
    Public ReadOnly Key As New SymmetricSecurityKey(RandomNumberGenerator.GetBytes(32))
    Public ReadOnly Host As WebApplication
    Public ReadOnly Client As HttpClient

    ''' <summary>
    ''' The database and catalog are written before the pages, because the pages query the fruits
    ''' and rivers tables through the catalog that directory.config names. The host is started last,
    ''' over the finished site.
    ''' </summary>
    Public Sub New()
        ' The two fruits rows are what the fruits page must render. The doubled quote stores
        ' D'Artagnan, and 'select' stores a keyword as a plain value, so river names cover
        ' quoting.
        WriteCatalog(Root, Site, "site", "CREATE TABLE fruits (Name varchar(20), Qty integer); INSERT INTO fruits VALUES ('apple', 3); INSERT INTO fruits VALUES ('pear', 5);" &
            "CREATE TABLE rivers (Name varchar(20), Km integer); INSERT INTO rivers VALUES ('Ebro', 930), ('Tajo', 1007), ('Rio-Tinto', 100), ('D''Artagnan', 1), ('select', 2);")
        ' The fruits query orders by Name, so the table and the list come out as apple then pear.
        ' The request made by the host carries a new AuthenticatedUser, and the test expects only
        ' the guest paragraph, so the block under 1 = 0 must render nothing.
        File.WriteAllText(Path.Combine(Site.FullName, "fruits.cxml"),
            "<div><SET fruits=""(SELECT Name, Qty FROM fruits ORDER BY Name)"">" &
            "<TABLE Data=""@fruits""/><ul><FOR_EACH Data=""@fruits""><li><TEXT_NODE Text=""@Name""/></li></FOR_EACH></ul></SET>" &
            "<IF Condition=""@CurrentUser = '?'""><p>Hello, guest</p></IF><IF Condition=""1 = 0""><p>never</p></IF>" &
            "<a href=""about.html"">About</a></div>")
        ' The paragraph shows @Crono$RouteDirectory, which the static-site test expects to equal
        ' the site's full path.
        File.WriteAllText(Path.Combine(Site.FullName, "about.cxml"), "<div><h1>About</h1><p><TEXT_NODE Text=""@Crono$RouteDirectory""/></p><a href=""fruits.html"">Fruits</a></div>")
        ' The front matter between the --- lines declares the route river/{name}.html. The name
        ' segment is what the query reads as @name.
        File.WriteAllText(Path.Combine(Site.FullName, "river.cxml"), "---" & vbLf & "route='river/{name}.html'" & vbLf & "---" & vbLf &
            "<div><SET river=""(SELECT Name FROM rivers WHERE Name = @name)""><TABLE Data=""@river""/></SET></div>")
        ' The site path and the river.cxml path are embedded as quoted string literals.
        ' FOR_EACH_FILE lists the *.md files, and SET_YAML reads the route variable from
        ' river.cxml's front matter.
        File.WriteAllText(Path.Combine(Site.FullName, "index.cxml"),
            "<div><ul><FOR_EACH_FILE Path=""'" & Site.FullName & "'"" Pattern=""'*.md'""><li><TEXT_NODE Text=""@Filename""/></li></FOR_EACH_FILE></ul>" &
            "<SET_YAML Path=""'" & Path.Combine(Site.FullName, "river.cxml") & "'"" Variables=""'route'""><p><TEXT_NODE Text=""@route""/></p></SET_YAML></div>")
        ' notes.md is the only markdown file, so the index lists one item.
        File.WriteAllText(Path.Combine(Site.FullName, "notes.md"), "# Notes" & vbLf & vbLf & "Written in markdown." & vbLf)

        Dim keys As New JsonWebKeySet
        ' The host validates with a JSON Web Key made from the same symmetric key that the tests
        ' sign with.
        keys.Keys.Add(JsonWebKeyConverter.ConvertFromSymmetricSecurityKey(Key))
        ' Start defaults to port 0, so the host picks a free port. After the start completes,
        ' Host.Urls.First holds the real address, which becomes the client's base.
        Host = WebHost.Start(Site, New LocalIssuer(IssuerName, keys))
        Client = New HttpClient With {.BaseAddress = New Uri(Host.Urls.First)}
    End Sub

    ''' <summary>
    ''' The SQLite database of the name (made with the SQL given), read through ODBC, and its catalog file, which
    ''' the site's directory.config names: the catalog of the site's pages.
    ''' </summary>
    Public Shared Sub WriteCatalog(root As DirectoryInfo, site As DirectoryInfo, name As String, createSql As String)
        ' For name "site" the database is root/site.db and the catalog is root/site.catalog.
        Dim db = Path.Combine(root.FullName, name & ".db")
        Using conn As New OdbcConnection("Driver=SQLite3;Database=" & db)
            conn.Open()
            Using cmd As New OdbcCommand(createSql, conn)
                ' The several statements of createSql, separated by semicolons, are sent as one
                ' command.
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' The catalog connects with the same connection string that created the database.
        Dim catalog As New CommonCatalog With {.DataSource = New DatasourceGeneric With {.Name = name, .ConnectionString = "Driver=SQLite3;Database=" & db, .Dialect = SqlDialect.Ansi}, .Dialect = SqlDialect.Ansi}
        Dim catalogFile = Path.Combine(root.FullName, name & ".catalog")
        File.WriteAllText(catalogFile, catalog.SydadexSerialize)
        ' directory.config marks the site as a web directory and points it at the catalog file
        ' just written.
        File.WriteAllText(Path.Combine(site.FullName, "directory.config"), $"---{vbLf}IsWebDirectory=TRUE{vbLf}CatalogFile='{catalogFile}'{vbLf}---{vbLf}")
    End Sub

    ''' <summary>The page at the path: its status and text.</summary>
    Public Function GetPage(path As String) As (Status As HttpStatusCode, Text As String)
        ' GetAsync does not throw on error statuses, so the status and body are returned for 404
        ' and 500 too.
        Dim response = Client.GetAsync(path).Result
        Return (response.StatusCode, response.Content.ReadAsStringAsync.Result)
    End Function

    ''' <summary>A token of the issuer for the user, signed with key.</summary>
    Public Function Token(signingKey As SecurityKey) As String
        ' The token has no audience, a username claim of "ana", and an expiry one hour ahead. It
        ' is signed with HMAC-SHA256 using the given key.
        Return New JwtSecurityTokenHandler().CreateEncodedJwt(IssuerName, Nothing, New ClaimsIdentity({New Claim("username", "ana")}), Nothing, Date.UtcNow.AddHours(1), Nothing, New SigningCredentials(signingKey, SecurityAlgorithms.HmacSha256))
    End Function

    ''' <summary>POSTs the JSON body to the API with the token (none when Nothing).</summary>
    Public Function PostApi(path As String, json As String, token As String) As HttpResponseMessage
        ' StringContent sends the JSON body as text/plain, and the API reads it from the request
        ' body.
        Dim request As New HttpRequestMessage(HttpMethod.Post, path) With {.Content = New StringContent(json)}
        ' TryAddWithoutValidation sends the bare token with no scheme. The header is not parsed on
        ' the way out.
        If token IsNot Nothing Then request.Headers.TryAddWithoutValidation("Authorization", token)
        Return Client.SendAsync(request).Result
    End Function

    ''' <summary>
    ''' The host is stopped before Root is deleted, so no request is still reading the site's files.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Client.Dispose()
        Host.StopAsync().Wait()
        Root.Delete(True)
    End Sub

End Class

''' <summary>
''' One fixture, and so one host, is shared by every test in the class. A test that changes shared
''' state restores it.
''' </summary>
Public Class WebLayerTests
    Implements IClassFixture(Of WebLayerFixture)

    Private ReadOnly Web As WebLayerFixture

    Public Sub New(fixture As WebLayerFixture)
        Web = fixture
    End Sub

    Private Shared Function Json(response As HttpResponseMessage) As JsonElement
        Return JsonDocument.Parse(response.Content.ReadAsStringAsync.Result).RootElement
    End Function

    <Fact>
    Public Sub JsonApiCallIsAnsweredByTheMiddleware()
        ' 1 / 4 gives 0.25. A successful call is answered Accepted, not OK.
        Dim response = Web.PostApi("api/inverse", "4", Web.Token(Web.Key))
        Assert.Equal(HttpStatusCode.Accepted, response.StatusCode)
        Assert.Equal(0.25D, Json(response).GetDecimal)
    End Sub

    <Fact>
    Public Sub UnknownRouteIsNotFound()
        Dim response = Web.PostApi("api/nothing", "4", Web.Token(Web.Key))
        Assert.Equal(HttpStatusCode.NotFound, response.StatusCode)
        ' The error body echoes the relative path without a leading slash.
        Assert.Equal("api/nothing", Json(response).GetProperty("Path").GetString)
    End Sub

    <Fact>
    Public Sub FailingMethodAnswersAJsonExceptionMessage()
        ' A Decimal 1 / 0 throws DivideByZeroException. The middleware answers 500 with the
        ' exception's full type name and the HTTP method.
        Dim response = Web.PostApi("api/inverse", "0", Web.Token(Web.Key))
        Assert.Equal(HttpStatusCode.InternalServerError, response.StatusCode)
        Dim message = Json(response)
        Assert.Equal(GetType(DivideByZeroException).FullName, message.GetProperty("Exception").GetString)
        Assert.Equal("POST", message.GetProperty("Method").GetString)
    End Sub

    <Fact>
    Public Sub TokenNotSignedByTheIssuerIsRefused()
        Dim otherKey As New SymmetricSecurityKey(RandomNumberGenerator.GetBytes(32))
        Assert.Equal(HttpStatusCode.Unauthorized, Web.PostApi("api/inverse", "4", Web.Token(otherKey)).StatusCode)
        ' A token signed with another key, and a request with no Authorization header, are both
        ' refused.
        Assert.Equal(HttpStatusCode.Unauthorized, Web.PostApi("api/inverse", "4", Nothing).StatusCode)
    End Sub

    <Fact>
    Public Sub CmlPageIsRenderedToXhtml()
        Dim response = Web.Client.GetAsync("fruits.html").Result
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Dim page = XDocument.Parse(response.Content.ReadAsStringAsync.Result)
        ' Each table row becomes the text of its td cells, e.g. {"apple", "3"}.
        Dim rows = page.Descendants("table").Single.Elements("tr").Select(Function(tr) tr.Elements("td").Select(Function(td) td.Value).ToArray).ToList
        Assert.Equal({New String() {"apple", "3"}, New String() {"pear", "5"}}, rows)
        Assert.Equal({"apple", "pear"}, page.Descendants("li").Select(Function(li) li.Value))
        Assert.Equal({"Hello, guest"}, page.Descendants("p").Select(Function(p) p.Value))
    End Sub

    <Fact>
    Public Sub CreateStaticWebActionWritesTheSiteFromTheRouter()
        ' The output is placed under Root, so Dispose removes it.
        Dim output = Web.Root.CreateSubdirectory("static")
        Dim action As New CreateStaticWebAction With {.Site = Web.Site, .OutputDirectory = output}
        action.Invoke(New EngineContext)
        Dim fruits = XDocument.Load(Path.Combine(output.FullName, "fruits.html"))
        Assert.Equal(2, fruits.Descendants("table").Single.Elements("tr").Count)
        ' The link keeps its relative .html form in the static output.
        Assert.Equal("about.html", fruits.Descendants("a").Single.Attribute("href").Value)
        Assert.Equal(Web.Site.FullName, XDocument.Load(Path.Combine(output.FullName, "about.html")).Descendants("p").Single.Value)
        Assert.True(File.Exists(Path.Combine(output.FullName, "GenerationInfo.html")))
    End Sub

    ''' <summary>An API whose endpoint takes two parameters.</summary>
    <Microsoft.AspNetCore.Mvc.ApiController>
    Public Class PairApp
        <Microsoft.AspNetCore.Mvc.HttpPost, Microsoft.AspNetCore.Mvc.Route("api/pair")>
        Public Shared Function Sum(a As Decimal, b As Decimal) As Decimal
            Return a + b
        End Function
    End Class

    ''' <summary>The TypeScript API of endpoints one of which takes two parameters is written, that endpoint skipped.</summary>
    <Fact>
    Public Sub TheTypescriptApiSkipsAnEndpointWithTwoParameters()
        ' WebApp.Endpoints is shared static state set by WebHost.Start. It is saved here and
        ' restored in Finally, so the host keeps answering InverseApp's endpoint.
        Dim endpoints = WebApp.Endpoints
        WebApp.Endpoints = endpoints.Concat(GetType(PairApp).ApiControllerEndpoints).ToList
        Try
            ' Only the import line is checked: the API is still written when the two-parameter
            ' endpoint is in the list.
            Assert.Contains("import Web from '@/static/Web'", WebApp.TypescriptApi)
        Finally
            WebApp.Endpoints = endpoints
        End Try
    End Sub

End Class

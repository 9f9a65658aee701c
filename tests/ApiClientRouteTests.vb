Imports System.Data.Odbc
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports Sydadex.Etl
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' The insert and identity batch of SQL Server (checked as text), the rows the generated API clients
''' insert on a SQLite database read through ODBC, and the route values of the README host's pages.
''' </summary>
Public Class ApiClientRouteTests
    Implements IClassFixture(Of WebLayerFixture)

    Private ReadOnly Web As WebLayerFixture

    Public Sub New(fixture As WebLayerFixture)
        Web = fixture
    End Sub

    ''' <summary>A SQLite database of authors in root (Id AUTOINCREMENT) and the file of a catalog named catalogName over it, with an authors resource (GET, POST).</summary>
    Friend Shared Function AuthorsCatalogFile(root As DirectoryInfo, catalogName As String) As FileInfo
        Dim connection = "Driver=SQLite3;Database=" & Path.Combine(root.FullName, "library.db")
        Using conn As New OdbcConnection(connection), cmd As New OdbcCommand("CREATE TABLE authors (Id INTEGER PRIMARY KEY AUTOINCREMENT, Name varchar(50))", conn)
            conn.Open() : cmd.ExecuteNonQuery()
        End Using
        Dim item = Function(name As String, definition As String) CType(New CommonBusinessItem With {.Name = name, .Guid = name.Replace(" ", ""), .Definition = definition.ToExpression}, IBusinessItem)
        Dim data = Function(name As String) CType(New ApiData With {.Name = name, .Expression = $"[Author {name}]".ToExpression}, IApiData)
        Dim catalog As New CommonCatalog With {
            .Name = catalogName, .Dialect = SqlDialect.Ansi, .DataSource = New DatasourceGeneric With {.ConnectionString = connection, .Dialect = SqlDialect.Ansi},
            .Tables = New List(Of ITable) From {New CommonTable With {.TableName = "authors", .PkColumns = {"Id"}, .TableColumns = {
                New CommonTableColumn With {.Name = "Id", .DataType = "int", .IsPk = True}, New CommonTableColumn With {.Name = "Name", .DataType = "varchar(50)"}}}},
            .Items = {New CommonBusinessItem With {.Name = "Authors", .Items = {item("Author Id", "authors.Id"), item("Author Name", "authors.Name")}}},
            .ApiResourceRoot = New ApiResource With {.Path = "", .Items = {New ApiResource With {.Path = "authors", .AllowGET = True, .AllowPOST = True, .Table = "authors",
                .Data = New ApiData With {.Name = "Authors", .DirectoryKind = ApiDirectoryKind.ObjectArray, .EntityName = "Author", .Items = {data("Id"), data("Name")}}}}}}
        Dim catalogFile = Path.Combine(root.FullName, "library.catalog")
        File.WriteAllText(catalogFile, catalog.SydadexSerialize)
        Return New FileInfo(catalogFile)
    End Function

    Private Shared Function SentWith(text As String) As String
        Dim sql = CronoSqlExecutionRequest.AllRequests.Last(Function(r) r.IsEnded AndAlso r.SQL IsNot Nothing AndAlso r.SQL.Contains(text)).SQL
        Return Regex.Replace(Regex.Replace(sql, "'[0-9T:. -]+'", "'date'"), "\s+", " ").Trim
    End Function

    ''' <summary>
    ''' The insert and SELECT SCOPE_IDENTITY() stay one command whatever backquotes the text holds: a
    ''' table name with one, and the log row of an action written SQL `...` (sent to a source no driver
    ''' reaches, which records each request before the connection fails).
    ''' </summary>
    <Fact>
    Public Sub TheIdentityBatchLetsBackquotesThrough()
        Dim source As New DatasourceGeneric With {.ConnectionString = "Driver={No such driver}"}
        Dim ins As New InsertBuilder("[Pedidos`2024]")
        ins.AddColumn("Cliente", 1)
        Assert.ThrowsAny(Of OdbcException)(Sub() ins.ExecuteAndRetriveIdentity(source))
        Assert.Equal("INSERT [Pedidos`2024] ([Cliente]) SELECT 1 SELECT SCOPE_IDENTITY();", SentWith("[Pedidos`2024]"))

        Dim info As New DataTable
        For Each item In [Enum].GetNames(GetType(SydadexViews.LogTable))
            info.Columns.Add(item)
        Next
        info.Rows.Add("quotes", "Log", "Id", "ParentId", "RootId", "StartDate", "EndDate", "Description", "RowsCount", "MessageError", "UserName", "Spid")
        Assert.ThrowsAny(Of OdbcException)(Sub() Call New LogTableInfo(info.Rows(0), source).LogStart(New ExecuteNonQueryAction("SQL `UPDATE t SET a = 1`")))
        Assert.Equal("INSERT [quotes].[Log] ([StartDate], [Description]) SELECT 'date', 'SQL `UPDATE t SET a = 1`' SELECT SCOPE_IDENTITY();", SentWith("[quotes]"))
    End Sub

    ''' <summary>
    ''' An AutoIncrement column is nullable in the generated VB and TypeScript clients, and a new row
    ''' posted without it (as the VB client's InsertAuthor posts its Author) leaves it to the source.
    ''' </summary>
    <Fact>
    Public Sub ANewRowOfTheGeneratedClientsGetsTheIdOfTheSource()
        Dim api As New ApiService(New CatalogFile(AuthorsCatalogFile(Web.Root, "library")).Catalog)

        Assert.Contains("Property Id As Int32?", api.GenerateClientCode(GeneratorLanguages.VisualBasic))
        Assert.Contains("Id: number | null", api.GenerateClientCode(GeneratorLanguages.TypeScript))
        For Each author In {"Borges", "Cortazar"}
            Assert.Equal("POST executed.", api.Post("authors", New With {.Id = CType(Nothing, Integer?), .Name = author}, New AuthenticatedUser With {.Username = "ana"}))
            Assert.DoesNotContain("Id", api.ExecutedQueries.Last)
        Next
        Assert.Equal("1 Borges, 2 Cortazar", api.Catalog.DataSource.ExecuteScalar(Of String)("SELECT group_concat(Id || ' ' || Name, ', ') FROM authors"))
    End Sub

    ''' <summary>A route value reaches the page decoded, as a path segment is.</summary>
    <Fact>
    Public Sub RouteValuesReachThePageDecoded()
        Using conn As New OdbcConnection("Driver=SQLite3;Database=" & Path.Combine(Web.Root.FullName, "site.db")), cmd As New OdbcCommand("INSERT INTO rivers VALUES ('Rio Tinto', 100)", conn)
            conn.Open() : cmd.ExecuteNonQuery()
        End Using
        Dim page = Web.GetPage("river/Rio%20Tinto.html")
        Assert.Equal(HttpStatusCode.OK, page.Status)
        Assert.Equal("Rio Tinto", XDocument.Parse(page.Text).Descendants("td").Single.Value)
    End Sub

End Class

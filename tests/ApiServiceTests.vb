Imports System.Data.Odbc
Imports System.IO
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.VisualBasic
Imports Sydadex.Etl
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' A catalog file over a SQLite database read through ODBC (authors and their books, business items in
''' folders, an API tree), served by ApiService through the VB client generated from it, compiled here.
''' </summary>
Public Class ApiServiceFixture
    Implements IDisposable

    ''' <summary>
    ''' A fresh temporary directory per fixture instance holds library.db and library.catalog;
    ''' Dispose deletes it with everything in it.
    ''' </summary>
    Public ReadOnly Root As DirectoryInfo = Directory.CreateTempSubdirectory("sydadex-api")
    Public ReadOnly Api As ApiService
    Public ReadOnly ClientCode As String
    ''' <summary>
    ''' Kept even when emission fails, so GeneratedVisualBasicClientCompiles can report the errors
    ''' rather than fail on a missing assembly.
    ''' </summary>
    Public ReadOnly Compiled As Emit.EmitResult
    ''' <summary>
    ''' Set only when emission succeeds; Client reads its types by name.
    ''' </summary>
    Private ReadOnly ClientAssembly As Reflection.Assembly

    Public Sub New()
        Dim connection = "Driver=SQLite3;Database=" & Path.Combine(Root.FullName, "library.db")
        ' One command runs several semicolon-separated statements. The tests rely on these rows:
        ' Borges (1) has books 10 and 11, Cortazar (2) has book 20. An "integer PRIMARY KEY"
        ' column in SQLite aliases the rowid, so an insert without Id still gets one.
        Using conn As New OdbcConnection(connection), cmd As New OdbcCommand(
            "CREATE TABLE authors (Id integer PRIMARY KEY, Name varchar(50)); CREATE TABLE books (Id integer PRIMARY KEY, AuthorId integer, Title varchar(50));" &
            "INSERT INTO authors VALUES (1, 'Borges'), (2, 'Cortazar'), (3, 'Onetti'), (4, 'Arlt');" &
            "INSERT INTO books VALUES (10, 1, 'Ficciones'), (11, 1, 'El Aleph'), (20, 2, 'Rayuela'), (30, 3, 'El pozo'), (40, 4, 'Los siete locos');", conn)
            conn.Open() : cmd.ExecuteNonQuery()
        End Using
        ' IsPk is true only for a column named exactly "Id".
        Dim column = Function(name As String, type As String) CType(New CommonTableColumn With {.Name = name, .DataType = type, .IsPk = name = "Id"}, ITableColumn)
        ' Guid drops the spaces ("Author Id" gives "AuthorId"), and names ending in "Id" are typed
        ' Integer, so "Author Id" and "Book Id" are Integer while "Author Name" is String.
        Dim item = Function(name As String, definition As String) CType(New CommonBusinessItem With {.Name = name, .Guid = name.Replace(" ", ""), .Definition = definition.ToExpression, .DataType = If(name.EndsWith("Id"), GetType(Integer), GetType(String))}, IBusinessItem)
        Dim data = Function(name As String, definition As String) CType(New ApiData With {.Name = name, .Expression = definition.ToExpression}, IApiData)
        ' Books is nested inside each author's row; the join below (authors.Id = books.AuthorId)
        ' links a book to its author.
        Dim books As New ApiData With {.Name = "Books", .DirectoryKind = ApiDirectoryKind.ObjectArray, .EntityName = "Book", .Items = {data("Id", "[Book Id]"), data("Title", "[Book Title]")}}
        ' The @id and @book parameters of these predicates match the route segments ":id#Number"
        ' and "books/:book#Number" of the API tree.
        Dim author As New ApiData With {.Name = "Author", .DirectoryKind = ApiDirectoryKind.Object, .ReferencedEntityName = "Author", .Predicate = "[Author Id] = @id".ToExpression}
        Dim book As New ApiData With {.Name = "Book", .DirectoryKind = ApiDirectoryKind.Object, .ReferencedEntityName = "Book", .Predicate = "[Book Id] = @book".ToExpression}
        ' The resulting routes are authors (the list), authors/:id (one author, with GET, POST,
        ' PUT and DELETE) and authors/:id/books/:book. For example, GetBook("2", "20") reads
        ' authors/2/books/20.
        Dim catalog As New CommonCatalog With {
            .Name = "library", .Dialect = SqlDialect.Ansi,
            .DataSource = New DatasourceGeneric With {.Name = "library", .ConnectionString = connection, .Dialect = SqlDialect.Ansi},
            .Tables = New List(Of ITable) From {
                New CommonTable With {.TableName = "authors", .PkColumns = {"Id"}, .TableColumns = {column("Id", "int"), column("Name", "varchar(50)")}},
                New CommonTable With {.TableName = "books", .PkColumns = {"Id"}, .TableColumns = {column("Id", "int"), column("AuthorId", "int"), column("Title", "varchar(50)")}}},
            .Joins = New List(Of IJoin) From {New JoinBase With {.TableAlias1 = "authors", .TableAlias2 = "books", .UsingColumnsTable1 = {"Id"}, .UsingColumnsTable2 = {"AuthorId"}}},
            .Items = {New CommonBusinessItem With {.Name = "Authors", .Items = {item("Author Id", "authors.Id"), item("Author Name", "authors.Name")}},
                      New CommonBusinessItem With {.Name = "Books", .Items = {item("Book Id", "books.Id"), item("Book Title", "books.Title")}}},
            .ApiResourceRoot = New ApiResource With {.Path = "", .Items = {
                New ApiResource With {.Path = "authors", .AllowGET = True, .Table = "authors",
                    .Data = New ApiData With {.Name = "Authors", .DirectoryKind = ApiDirectoryKind.ObjectArray, .EntityName = "Author",
                                              .Items = {data("Id", "[Author Id]"), data("Name", "[Author Name]"), books}},
                    .Items = {New ApiResource With {.Path = ":id#Number", .AllowGET = True, .AllowPOST = True, .PostToParent = True, .AllowPUT = True, .AllowDELETE = True, .Table = "authors", .Data = author,
                        .Items = {New ApiResource With {.Path = "books/:book#Number", .AllowGET = True, .Table = "books", .Data = book}}}}}}}}
        Dim catalogFile = Path.Combine(Root.FullName, "library.catalog")
        File.WriteAllText(catalogFile, catalog.SydadexSerialize)

        Api = New ApiService(New CatalogFile(New FileInfo(catalogFile)).Catalog)
        ClientCode = Api.GenerateClientCode(GeneratorLanguages.VisualBasic)
        ' Every loaded assembly that has a file is referenced, because the generated code uses
        ' ApiService, AuthenticatedUser and other loaded types. Dynamic assemblies, and those
        ' loaded from bytes, have no location to reference.
        Dim references = AppDomain.CurrentDomain.GetAssemblies.Where(Function(a) Not a.IsDynamic AndAlso a.Location <> "").Select(Function(a) MetadataReference.CreateFromFile(a.Location))
        ' These namespaces are imported project-wide, so the generated code's unqualified names
        ' resolve without Imports of its own.
        Dim compilation = VisualBasicCompilation.Create("LibraryClient", {VisualBasicSyntaxTree.ParseText(ClientCode)}, references,
            New VisualBasicCompilationOptions(OutputKind.DynamicallyLinkedLibrary, globalImports:={"System", "System.Collections.Generic", "ValmeZo", "Sydadex.Sql"}.Select(Function(n) GlobalImport.Parse(n))))
        Using stream As New MemoryStream
            Compiled = compilation.Emit(stream)
            ' The bytes are loaded only after a successful emit; a failed one leaves an incomplete
            ' image in the stream.
            If Compiled.Success Then ClientAssembly = Reflection.Assembly.Load(stream.ToArray)
        End Using
    End Sub

    ''' <summary>The generated CatalogUserApiService over the service, for a user.</summary>
    Public Function Client() As Object
        ' Each call builds a new client for user "ana". It is returned as Object, so the tests
        ' call its members late-bound.
        Return Activator.CreateInstance(ClientAssembly.GetType("Sydadex.API.Library.CatalogUserApiService"), Api, New AuthenticatedUser With {.Username = "ana"})
    End Function

    ''' <summary>A value of the database.</summary>
    Public Function Scalar(sql As String) As Object
        ' Runs on the catalog's own data source, the same SQLite file the service writes.
        Return Api.Catalog.DataSource.ExecuteScalar(Of Object)(sql)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Root.Delete(True)
    End Sub

End Class

''' <summary>
''' These tests share one fixture and change its rows: author 5 is added, 3 is renamed and 4 is
''' deleted.
''' </summary>
Public Class ApiServiceTests
    Implements IClassFixture(Of ApiServiceFixture)

    Private ReadOnly Fixture As ApiServiceFixture

    Public Sub New(fixture As ApiServiceFixture)
        Me.Fixture = fixture
    End Sub

    <Fact>
    Public Sub GeneratedVisualBasicClientCompiles()
        ' Only errors fail the test; warnings in the generated code are allowed.
        Assert.Empty(Fixture.Compiled.Diagnostics.Where(Function(d) d.Severity = DiagnosticSeverity.Error))
        Assert.Contains("Function GetAuthor(id As String, Optional filter As Object = Nothing) As Author", Fixture.ClientCode)
        Assert.Contains("Property Name As String", Fixture.ClientCode)
    End Sub

    <Fact>
    Public Sub GetOfAnArrayReturnsTheRowsWithTheirNestedArrays()
        Dim authors As IEnumerable(Of Object) = Fixture.Client.GetAuthors
        Dim borges = authors.Single(Function(a) a.Id = 1)
        Assert.Equal("Borges", CStr(borges.Name))
        ' Order sorts the titles so the check does not depend on row order; Borges's books 10 and
        ' 11 give {"El Aleph", "Ficciones"}.
        Assert.Equal({"El Aleph", "Ficciones"}, CType(borges.Books, IEnumerable(Of Object)).Select(Function(b) CStr(b.Title)).Order)
    End Sub

    <Fact>
    Public Sub GetOfAnItemAndOfANestedItemReturnTheirRows()
        Dim client = Fixture.Client
        Assert.Equal("Cortazar", CStr(client.GetAuthor("2").Name))
        Assert.Equal("Rayuela", CStr(client.GetBook("2", "20").Title))
        ' The filter asks for author 2 with the name Borges, which matches no row, so GetAuthor
        ' returns Nothing.
        Assert.Null(client.GetAuthor("2", New With {.AuthorName = "Borges"}))
    End Sub

    <Fact>
    Public Sub PostInsertsTheRow()
        Dim client = Fixture.Client
        Dim author = client.GetAuthor("3")
        ' The row read for author 3 is reused as the body, with a new Id and Name, for
        ' InsertAuthor to post.
        author.Id = 5 : author.Name = "Quiroga"
        Assert.Equal("POST executed.", CStr(client.InsertAuthor(author)))
        Assert.Equal("Quiroga", CStr(Fixture.Scalar("SELECT Name FROM authors WHERE Id = 5")))
    End Sub

    <Fact>
    Public Sub PostWithoutTheIdentityInsertsTheRow()
        Assert.Equal("POST executed.", Fixture.Api.Post("authors", New With {.Name = "Hudson"}, New AuthenticatedUser With {.Username = "ana"}))
        ' The anonymous body has no Id; the count checks that SQLite gave the row one.
        Assert.Equal(1L, CLng(Fixture.Scalar("SELECT COUNT(*) FROM authors WHERE Name = 'Hudson' AND Id IS NOT NULL")))
    End Sub

    <Fact>
    Public Sub PutUpdatesTheRow()
        Dim client = Fixture.Client
        Dim author = client.GetAuthor("3")
        author.Name = "Juan Carlos Onetti"
        Assert.Equal("PUT executed.", CStr(client.UpdateAuthor("3", author)))
        Assert.Equal("Juan Carlos Onetti", CStr(Fixture.Scalar("SELECT Name FROM authors WHERE Id = 3")))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheRow()
        Assert.Equal("DELETE executed.", CStr(Fixture.Client.DeleteAuthor("4")))
        Assert.Equal(0L, CLng(Fixture.Scalar("SELECT COUNT(*) FROM authors WHERE Id = 4")))
    End Sub

End Class

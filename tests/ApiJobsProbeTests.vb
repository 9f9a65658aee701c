Imports System.IO
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>Faults a new user meets with the web API and the jobs, each through the program's own code.</summary>
Public Class ApiJobsProbeTests
    Implements IClassFixture(Of ApiServiceFixture)

    Private ReadOnly Fixture As ApiServiceFixture

    Public Sub New(fixture As ApiServiceFixture)
        Me.Fixture = fixture
    End Sub

    ''' <summary>Runs the test with the authors' first column marked as the catalog's identity, then unmarks it.</summary>
    Private Sub WithIdentity(test As Action)
        Fixture.Api.Catalog.Tables.First.TableColumns.First.IsIdentity = True
        Try
            test()
        Finally
            Fixture.Api.Catalog.Tables.First.TableColumns.First.IsIdentity = False
        End Try
    End Sub

    ''' <summary>
    ''' The generated client's UpdateAuthor after GetAuthor leaves the catalog's identity column out of the SET
    ''' (SQL Server and PostgreSQL refuse to update it); the resource's predicate finds the row.
    ''' </summary>
    <Fact>
    Public Sub PutLeavesTheIdentityOutOfTheUpdate()
        WithIdentity(
            Sub()
                Dim client = Fixture.Client
                Dim author = client.GetAuthor("2")
                author.Name = "Julio Cortazar"
                Assert.Equal("PUT executed.", CStr(client.UpdateAuthor("2", author)))
                Assert.Matches("^UPDATE authors\s+SET\s+Name='Julio Cortazar'\s+WHERE\s+\[Id\] = 2\s*$", Fixture.Api.ExecutedQueries.Last)
                Assert.Equal("Julio Cortazar", CStr(Fixture.Scalar("SELECT Name FROM authors WHERE Id = 2")))
            End Sub)
    End Sub

    ''' <summary>A PUT whose body holds only the identity has no column to set: nothing is sent and the PUT succeeds.</summary>
    <Fact>
    Public Sub PutOfOnlyTheIdentitySendsNothing()
        WithIdentity(
            Sub()
                Dim sent = Fixture.Api.ExecutedQueries.Count
                Assert.Equal("PUT executed.", Fixture.Api.Put("authors/4", New With {.Id = 4}, New AuthenticatedUser With {.Username = "ana"}))
                Assert.Equal(sent, Fixture.Api.ExecutedQueries.Count)
            End Sub)
    End Sub

    ''' <summary>A PUT whose body holds only the identity still finds its row first: to a missing id it answers not found.</summary>
    <Fact>
    Public Sub PutOfOnlyTheIdentityToAMissingRowIsNotFound()
        WithIdentity(
            Sub()
                Dim ex = Assert.ThrowsAny(Of Exception)(
                    Sub() Fixture.Api.Put("authors/99", New With {.Id = 99}, New AuthenticatedUser With {.Username = "ana"}))
                Assert.Equal(Language.Literals.TheRecordToDeleteOrUpdateWasNotFound, ex.Message)
            End Sub)
    End Sub

    ''' <summary>A route value that does not parse as its type (abc for :id#Number) is a route not found, not a FormatException.</summary>
    <Fact>
    Public Sub ARouteValueThatDoesNotParseIsARouteNotFound()
        Assert.Throws(Of RouteNotFoundApiException)(Sub() Fixture.Api.Get("authors/abc", New AuthenticatedUser With {.Username = "ana"}))
    End Sub

    ''' <summary>
    ''' Runs the test with the authorizations given to the authors resource and to its item (authors/:id), then takes them away.
    ''' </summary>
    Private Sub WithAuthorizations(authors As Authorization(), item As Authorization(), test As Action)
        Dim resource = CType(CType(Fixture.Api.Catalog.ApiResourceRoot, ApiResource).Items.First, ApiResource)
        resource.Authorizations = authors
        CType(resource.Items.First, ApiResource).Authorizations = item
        Try
            test()
        Finally
            resource.Authorizations = Nothing
            CType(resource.Items.First, ApiResource).Authorizations = Nothing
        End Try
    End Sub

    ''' <summary>The authorizations of a resource are applied: a user they do not let read it is refused as an unauthorized catalog is.</summary>
    <Fact>
    Public Sub AResourceRefusesAUserItsAuthorizationsDoNotAllow()
        WithAuthorizations({New Authorization("ana", AccessType.R)}, Nothing,
            Sub()
                Assert.Equal("Borges", CStr(Fixture.Api.Get("authors/1", New AuthenticatedUser With {.Username = "ana"})("Name")))
                Assert.Throws(Of CatalogNotAuthorizedException)(Sub() Fixture.Api.Get("authors/1", New AuthenticatedUser With {.Username = "bob"}))
            End Sub)
    End Sub

    ''' <summary>A user a resource lets only read (R) is refused its PUT, POST and DELETE as an unauthorized catalog is.</summary>
    <Fact>
    Public Sub AResourceRefusesTheWritesOfAUserItLetsOnlyRead()
        WithAuthorizations({New Authorization("luis", AccessType.R)}, Nothing,
            Sub()
                Dim luis As New AuthenticatedUser With {.Username = "luis"}
                Assert.Throws(Of CatalogNotAuthorizedException)(Sub() Fixture.Api.Put("authors/99", New With {.Name = "Arlt"}, luis))
                Assert.Throws(Of CatalogNotAuthorizedException)(Sub() Fixture.Api.Post("authors", New With {.Id = 98, .Name = "Arlt"}, luis))
                Assert.Throws(Of CatalogNotAuthorizedException)(Sub() Fixture.Api.Delete("authors/99", luis))
            End Sub)
    End Sub

    ''' <summary>A user a parent resource lets only read (R) writes a resource whose own authorizations let it read and write (RW).</summary>
    <Fact>
    Public Sub TheNearestAuthorizationsOfAResourceLetAUserWrite()
        WithAuthorizations({New Authorization("*", AccessType.R)}, {New Authorization("ana", AccessType.RW)},
            Sub()
                Assert.Equal("PUT executed.", Fixture.Api.Put("authors/4", New With {.Name = "Roberto Arlt"}, New AuthenticatedUser With {.Username = "ana"}))
                Assert.Equal("Roberto Arlt", CStr(Fixture.Scalar("SELECT Name FROM authors WHERE Id = 4")))
            End Sub)
    End Sub

    ''' <summary>Exists and DeleteIfExists ask as their user: one the resource lets read and write (RW) finds and deletes the row.</summary>
    <Fact>
    Public Sub ExistsAndDeleteIfExistsAskAsTheirUser()
        WithAuthorizations({New Authorization("ana", AccessType.RW)}, Nothing,
            Sub()
                Dim ana As New AuthenticatedUser With {.Username = "ana"}
                Assert.True(Fixture.Api.Exists("authors/1", ana))
                Fixture.Api.DeleteIfExists("authors/3", ana)
                Assert.Equal(0L, CLng(Fixture.Scalar("SELECT COUNT(*) FROM authors WHERE Id = 3")))
            End Sub)
    End Sub

End Class

<Collection("ODBC database")>
Public Class JobsProbeTests
    Inherits OdbcDatabaseTests

    ''' <summary>A CSV export of a job run from its file writes its relative FILE NAME in the job's folder.</summary>
    <Fact>
    Public Sub CsvOfAJobWritesInTheJobsFolder()
        Dim folder = Directory.CreateTempSubdirectory("csv-job")
        File.WriteAllText(Path.Combine(folder.FullName, "Export.job"), "CSV FILE NAME 'clientes.csv' QUERY 'SELECT nombre FROM odbc_jobs.clientes ORDER BY id'")
        Dim run As New ExecuteTelviZoCodeAction(New FileInfo(Path.Combine(folder.FullName, "Export.job")), Nothing)
        Engine().Execute(run)
        Dim lines = File.ReadAllLines(Path.Combine(folder.FullName, "clientes.csv"))
        folder.Delete(True)
        Assert.Contains("Eva", lines.Last)
    End Sub

End Class

Imports Sydadex.Sql
Imports ValmeZo

''' <summary>Bad route values and resource authorizations of the catalog API over a SQLite database read through ODBC.</summary>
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

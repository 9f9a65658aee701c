''' <summary>PUT of the catalog API over its SQLite database read through ODBC.</summary>
Public Class ApiPutTests
    Implements IClassFixture(Of ApiServiceFixture)

    Private ReadOnly Fixture As ApiServiceFixture

    Public Sub New(fixture As ApiServiceFixture)
        Me.Fixture = fixture
    End Sub

    ''' <summary>A PUT whose body holds only the identity still finds its row first: to a missing id it answers not found.</summary>
    <Fact>
    Public Sub PutOfOnlyTheIdentityToAMissingRowIsNotFound()
        Fixture.Api.Catalog.Tables.First.TableColumns.First.IsIdentity = True
        Dim user As New ValmeZo.AuthenticatedUser With {.Username = "ana"}
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() Fixture.Api.Put("authors/99", New With {.Id = 99}, user))
        Assert.Equal(ValmeZo.Language.Literals.TheRecordToDeleteOrUpdateWasNotFound, ex.Message)
    End Sub

End Class

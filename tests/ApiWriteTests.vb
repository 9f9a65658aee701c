Imports ValmeZo

''' <summary>Writes of the catalog API over its SQLite database read through ODBC.</summary>
Public Class ApiWriteTests
    Implements IClassFixture(Of ApiServiceFixture)

    Private ReadOnly Fixture As ApiServiceFixture

    Public Sub New(fixture As ApiServiceFixture)
        Me.Fixture = fixture
    End Sub

    ''' <summary>A PUT whose body holds only the identity has no column to set: nothing is sent and the PUT succeeds.</summary>
    <Fact>
    Public Sub PutOfOnlyTheIdentitySendsNothing()
        Fixture.Api.Catalog.Tables.First.TableColumns.First.IsIdentity = True
        Dim sent = Fixture.Api.ExecutedQueries.Count
        Assert.Equal("PUT executed.", Fixture.Api.Put("authors/4", New With {.Id = 4}, New AuthenticatedUser With {.Username = "ana"}))
        Assert.Equal(sent, Fixture.Api.ExecutedQueries.Count)
    End Sub

End Class

''' <summary>INSERT INTO t SELECT of computed values without names, run on the PostgreSQL test database as a script.</summary>
<Collection("ODBC database")>
Public Class InsertSelectWriteTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub AnInsertOfComputedValuesFillsTheColumnsInOrder()
        Scalar("DROP SCHEMA IF EXISTS api_write CASCADE; CREATE SCHEMA api_write; CREATE TABLE api_write.t (n int, s varchar(10)); SELECT 1")
        Dim script As New ExecuteTelviZoCodeAction("INSERT INTO api_write.t SELECT 50 + 7, 'Con' || 'cat'", "Script", Nothing)
        Engine().Execute(script)
        Assert.Equal(ActionStatus.Correct, script.Status)
        Assert.Equal("57 Concat", CStr(Scalar("SELECT n || ' ' || s FROM api_write.t")))
    End Sub

End Class

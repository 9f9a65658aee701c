Imports ValmeZo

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

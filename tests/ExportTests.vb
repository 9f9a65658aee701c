Imports System.IO
Imports ValmeZo

''' <summary>
''' Exports as users run them, on the database of the ODBC tests: the CSV statement of a script.
''' </summary>
<Collection("ODBC database")>
Public Class ExportTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub ACsvStatementOfAScriptWritesCountsTimesAndQuotedTextOfItsQuery()
        Dim file = Path.Combine(Path.GetTempPath(), $"script-{Guid.NewGuid():N}.csv")
        Engine().Execute(New ExecuteTelviZoCodeAction($"CSV '{file}' SEPARATOR ';' SELECT count(*) AS n, timestamp '2026-01-02 13:45:10' AS t, 'a;b ""c""' AS s FROM odbc_jobs.clientes;", "Script", Nothing))
        Dim lines = IO.File.ReadAllLines(file)
        IO.File.Delete(file)
        Assert.Equal({"n;t;s", "3;2026-01-02 13:45:10;""a;b """"c"""""""}, lines)
    End Sub

End Class

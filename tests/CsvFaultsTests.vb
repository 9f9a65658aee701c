Imports System.IO
Imports ValmeZo

''' <summary>
''' The CSV statement of a script as users run it on the database of the ODBC tests, in a culture whose minus sign is not '-'.
''' </summary>
<Collection("ODBC database")>
Public Class CsvFaultsTests
    Inherits OdbcDatabaseTests

    <Fact>
    Public Sub ACsvStatementWritesNegativeIntegersAsOtherNumbersWhateverTheCulture()
        Dim file = Path.Combine(Path.GetTempPath(), $"script-{Guid.NewGuid():N}.csv")
        Dim before = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("sv-SE")
        Try
            Engine().Execute(New ExecuteTelviZoCodeAction($"CSV '{file}' SEPARATOR ';' SELECT -5 AS i, -1234.5::numeric(10,2) AS m;", "Script", Nothing))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = before
        End Try
        Dim lines = IO.File.ReadAllLines(file)
        IO.File.Delete(file)
        Assert.Equal({"i;m", "-5;-1234.50"}, lines)
    End Sub

End Class

Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' The language's own expressions as the CONDITION of an IF job evaluates them, on the database of the ODBC tests:
''' NULL dates, negative digits of ROUND, the PostgreSQL type names of CAST and a condition that is text.
''' </summary>
<Collection("ODBC database")>
Public Class EvaluatorNullTests
    Inherits OdbcDatabaseTests

    Private Shared Function Met(condition As String) As Boolean
        Dim eng = Engine()
        eng.Execute(($"IF (SHELL COMMAND (EXECUTABLE '/bin/echo' ARGUMENTS ('condition met'))) CONDITION '{condition.Replace("'", "''")}'").SydadexDeserialize(Of EngineAction)())
        Return eng.Log.Contains("condition met")
    End Function

    <Theory>
    <InlineData("YEAR((SELECT CAST(NULL AS date))) IS NULL")>
    <InlineData("MONTH(NULL) IS NULL")>
    <InlineData("DAY(NULL) IS NULL")>
    <InlineData("DATEPART(year, (SELECT CAST(NULL AS date))) IS NULL")>
    <InlineData("DATEADD(day, 1, NULL) IS NULL")>
    <InlineData("DATEDIFF(day, '2024-01-01', (SELECT CAST(NULL AS date))) IS NULL")>
    <InlineData("EOMONTH(NULL) IS NULL")>
    Public Sub ADateFunctionOfNullIsNull(condition As String)
        Assert.True(Met(condition))
    End Sub

    <Theory>
    <InlineData("ROUND(1234, -2) = 1200")>
    <InlineData("ROUND((SELECT 1250.0), -2) = 1300")>
    Public Sub RoundWithNegativeDigitsRoundsToTensAndHundreds(condition As String)
        Assert.True(Met(condition))
    End Sub

    <Theory>
    <InlineData("CAST('1.5' AS double precision) + 1 = 2.5")>
    <InlineData("CAST('1.5' AS float8) + 1 = 2.5")>
    <InlineData("CAST('7' AS int4) / 2 = 3")>
    <InlineData("CAST('7' AS int8) / 2 = 3")>
    <InlineData("CAST('t' AS boolean)")>
    <InlineData("CAST('2024-01-02' AS timestamp) = '2024-01-02 00:00'")>
    Public Sub CastTakesThePostgreSqlTypeNames(condition As String)
        Assert.True(Met(condition))
    End Sub

    <Fact>
    Public Sub AConditionThatIsTextIsNotABoolean()
        Dim ex = Assert.Throws(Of SydadexException)(Function() Met("IIF(1 = 1, 'maybe', 'no')"))
        Assert.Contains("is not a Boolean", ex.Message)
    End Sub

End Class

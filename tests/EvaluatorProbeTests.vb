Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' The language's own expressions as jobs evaluate them: the CONDITION of an IF action, with its sub-queries run on the
''' database of the ODBC tests; functions of NULL, negative digits of ROUND, the PostgreSQL type names of CAST, a cast of
''' text that is no number and a condition that is text.
''' </summary>
<Collection("ODBC database")>
Public Class EvaluatorProbeTests
    Inherits OdbcDatabaseTests

    ''' <summary>
    ''' Returns True when the IF ran its SHELL COMMAND, that is, when echo wrote 'condition met' to
    ''' the engine log.
    ''' </summary>
    Private Shared Function Met(condition As String) As Boolean
        Dim eng = Engine()
        ' Single quotes are doubled so the condition fits inside the quoted CONDITION literal:
        ' 'ANA' becomes ''ANA''.
        eng.Execute(($"IF (SHELL COMMAND (EXECUTABLE '/bin/echo' ARGUMENTS ('condition met'))) CONDITION '{condition.Replace("'", "''")}'").
                    SydadexDeserialize(Of EngineAction)())
        ' The log is searched as text, and the run needs /bin/echo on the machine.
        Return eng.Log.Contains("condition met")
    End Function

    <Theory>
    <InlineData("(SELECT count(*) FROM odbc_jobs.clientes) = 3")>
    <InlineData("(SELECT ciudad FROM odbc_jobs.clientes WHERE id = 3) IS NULL")>
    <InlineData("CASE (SELECT count(*) FROM odbc_jobs.clientes) WHEN 3 THEN 1 ELSE 0 END = 1")>
    <InlineData("UPPER((SELECT nombre FROM odbc_jobs.clientes WHERE id = 1)) = 'ANA'")>
    <InlineData("2 BETWEEN (SELECT min(id) FROM odbc_jobs.clientes) AND 3")>
    <InlineData("3 IN (1, (SELECT max(id) FROM odbc_jobs.clientes))")>
    Public Sub ASubQueryInsideAnExpressionStandsForItsFirstCell(condition As String)
        ' Inside an expression, a sub-query stands for the first cell of its result.
        Assert.True(Met(condition))
    End Sub

    <Theory>
    <InlineData("DATEDIFF(hour, '2024-01-01 10:59', '2024-01-01 11:00') = 1")>
    <InlineData("DATEDIFF(second, '2024-01-01 10:59:59.9', '2024-01-01 11:00:00.1') = 1")>
    <InlineData("SUBSTRING('abcdef', 0, 3) = 'ab'")>
    <InlineData("REPLACE('abc', '', 'x') = 'abc'")>
    <InlineData("CONVERT(decimal(10, 2), '1.5') = 1.5")>
    <InlineData("ROUND((SELECT 1.005), 2) = 1.01")>
    Public Sub AFunctionGivesWhatTheDatabaseGives(condition As String)
        ' The expected values follow the database: DATEDIFF(hour) counts the boundary crossed at
        ' 11:00, so 10:59 to 11:00 gives 1, and SUBSTRING from 0 for 3 covers positions 0 to 2, of
        ' which only 1 and 2 exist, giving 'ab'.
        Assert.True(Met(condition))
    End Sub

    <Theory>
    <InlineData("3 NOT IN (1, NULL)")>
    <InlineData("NOT ('Lugo' IN (SELECT ciudad FROM odbc_jobs.clientes))")>
    <InlineData("CASE NULL WHEN NULL THEN TRUE ELSE FALSE END")>
    Public Sub AComparisonWithNullIsUnknown(condition As String)
        ' These come out false, not as an error: 3 NOT IN (1, NULL) is unknown because 3 <> NULL
        ' is unknown, and IF treats unknown as not met.
        Assert.False(Met(condition))
    End Sub

    <Theory>
    <InlineData("YEAR((SELECT CAST(NULL AS date))) IS NULL")>
    <InlineData("DATEPART(year, (SELECT CAST(NULL AS date))) IS NULL")>
    <InlineData("('a' || (SELECT CAST(NULL AS text))) IS NULL")>
    Public Sub AFunctionOfNullIsNull(condition As String)
        ' Null passes through a function: YEAR of a null date is null, and 'a' joined with null is
        ' null.
        Assert.True(Met(condition))
    End Sub

    <Theory>
    <InlineData("ROUND(1234, -2) = 1200")>
    <InlineData("ROUND((SELECT 1250.0), -2) = 1300")>
    Public Sub RoundWithNegativeDigitsRoundsToTensAndHundreds(condition As String)
        ' With -2 digits, ROUND works in hundreds: 1234 gives 1200, and 1250.0 rounds up to 1300.
        Assert.True(Met(condition))
    End Sub

    <Theory>
    <InlineData("CAST('1.5' AS double precision) + 1 = 2.5")>
    <InlineData("CAST('7' AS int4) / 2 = 3")>
    <InlineData("CAST('7' AS int8) / 2 = 3")>
    <InlineData("CAST('t' AS boolean)")>
    <InlineData("NOT CAST((SELECT 'f') AS boolean)")>
    <InlineData("CAST('2024-01-02' AS timestamp) = '2024-01-02 00:00'")>
    Public Sub CastTakesThePostgreSqlTypeNames(condition As String)
        ' int4 and int8 divide as integers, so 7 / 2 gives 3.
        Assert.True(Met(condition))
    End Sub

    <Fact>
    Public Sub AConditionThatIsTextIsNotABoolean()
        ' IIF gives the text 'maybe', and a text condition raises an error instead of counting as
        ' false.
        Dim ex = Assert.Throws(Of SydadexException)(Function() Met("IIF(1 = 1, 'maybe', 'no')"))
        Assert.Contains("is not a Boolean", ex.Message)
    End Sub

    <Fact>
    Public Sub ACastOfTextThatIsNoNumberIsASyntaxError()
        Dim ex = Assert.Throws(Of SydadexException)(Function() Met("CAST((SELECT 'abc') AS int) = 1"))
        ' The message is the language's syntax-error literal, a space, and the text that failed to
        ' convert.
        Assert.Equal($"{Language.Literals.ThereIsASyntaxError} abc", ex.Message)
    End Sub

End Class

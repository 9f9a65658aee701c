Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' Functions, operators and literals the product's own code writes into expressions (report
''' calculated columns, inverted filters, entity codes), read back from their text, evaluated and,
''' where reports send them to the database, run in a catalog query on the ODBC source.
''' </summary>
<Collection("ODBC database")>
Public Class WrittenExpressionsTests
    Inherits OdbcDatabaseTests

    <Theory>
    <InlineData("divide(1, 4)", 0.25, True)>
    <InlineData("divide(1, 0)", Nothing, True)>
    <InlineData("addition(2, 3)", 5, True)>
    <InlineData("substraction(2, 3)", -1, True)>
    <InlineData("pct(6, 4)", 0.5, True)>
    <InlineData("pctvariance(3, 4)", -0.25, True)>
    <InlineData("zeroifnull(NULL)", 0, True)>
    <InlineData("if(1 = 2) = NO", True, False)>
    <InlineData("iif(1 = 2) = NO", True, True)>
    <InlineData("iif(2 > 1) = YES", True, True)>
    <InlineData("cast('12' AS integer) + 1", 13, True)>
    <InlineData("isnumeric('12') + isnumeric('a')", 1, False)>
    <InlineData("count(DISTINCT {1, 1, 2})", 2, False)>
    Public Sub AFunctionTheCodeWritesIsReadEvaluatedAndRun(text As String, expected As Object, inSql As Boolean)
        Dim written = text.ToExpression.SydadexSql
        Dim value = written.ToExpression.Evaluate(New ExpressionDictionary)
        Assert.Equal(expected, If(value Is Nothing, Nothing, ExtensionesDeIExpression.ConvertValue(value, If(expected?.GetType, GetType(Object)))))
        If Not inSql Then Return
        Dim cat As New CommonCatalog With {.Name = "G", .DataSource = Source(), .Dialect = SqlDialect.Ansi, .LocalAuthenticationMode = SydadexAuthenticationMode.None,
            .Tables = New List(Of ITable) From {New CommonTable("odbc_jobs", "clientes") With {.TableAlias = "c"}},
            .Items = {New CommonBusinessItem With {.Name = "Id", .Guid = Maths.CreateGuid(8), .Definition = "c.id".ToExpression}}}
        cat.Initialize()
        Dim dt = cat.ExecuteQuery(New SydadexSqlExecutionRequest($"SELECT [Id], CALCULATE {written} AS [R] FROM DATABASE [G] WHERE [Id] = 1", cat.EngineContext))
        Dim cell = dt.Rows(0)("R")
        Assert.Equal(expected, If(TypeOf cell Is DBNull, Nothing, ExtensionesDeIExpression.ConvertValue(cell, If(expected?.GetType, GetType(Object)))))
    End Sub
End Class

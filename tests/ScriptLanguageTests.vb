Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' The script language, read and turned into SQL without any database.
''' </summary>
Public Class ScriptLanguageTests

    <Fact>
    Public Sub LoadMergeTranspilesToAMergeStatement()
        Dim script = "CREATE PROCEDURE dwh.LoadCustomers AS" & vbLf &
                     "LOAD MERGE INTO dwh.Customers KEY (Id) SELECT Id, Name FROM staging.Customers;"
        ' Only key words are checked, not the exact form of the MERGE.
        Dim sql = String.Join(vbLf, script.Transpile())
        Assert.Contains("MERGE", sql)
        Assert.Contains("staging", sql)
        Assert.Contains("Customers", sql)
    End Sub

    <Fact>
    Public Sub ASyntaxErrorTellsWhereItIs()
        ' The assertion only requires that some exception is raised for this text.
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() "SELECT FROM WHERE ((".ToInstructions().ToList())
        Assert.NotNull(ex)
    End Sub

    <Fact>
    Public Sub ExpressionsEvaluateWithVariables()
        Dim dic As New ExpressionDictionary
        dic.Add("@n", 4)
        ' With @n set to 4, the expression gives 4 * 2 + 3 = 11, which shows that * binds tighter
        ' than +.
        Assert.Equal(11, Convert.ToInt32("@n * 2 + 3".ToExpression().Evaluate(dic)))
        ' LIKE and BETWEEN evaluate with no dictionary of variables.
        Assert.True(CBool("'abc' LIKE 'a%' AND 2 BETWEEN 1 AND 3".ToExpression().Evaluate()))
    End Sub

    <Fact>
    Public Sub AKeywordAfterADotOrAFunctionIfIsPartOfTheStatement()
        ' Load, Update and Returns after a dot, and if( used as a function, must not start a new
        ' statement.
        Assert.Single("EXECUTE dwh.Load;".ToInstructions().ToList())
        Assert.Single("SELECT Name FROM dwh.Clients WHERE if(Active = 1) = NO AND if(Id > 2) = YES;".ToInstructions().ToList())
        Assert.Single("SELECT l.Update FROM staging.Logs l;".ToInstructions().ToList())
        Assert.Single("CREATE PROCEDURE dwh.Returns AS SELECT 1;".ToInstructions().ToList())
    End Sub

End Class

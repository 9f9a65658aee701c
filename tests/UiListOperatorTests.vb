Imports ValmeZo
Imports Sydadex.Sql

Public Class UiListOperatorTests

    ''' <summary>
    ''' The filter screens show check boxes for the operators EsLista counts as lists: each of the four "in / out of the
    ''' list" names keeps every chosen value, as In and NotIn do.
    ''' </summary>
    <Fact>
    Public Sub EachListOperatorKeepsEveryValueOfItsList()
        Dim sqlOf = Function(op As OperatorType)
                        Dim pred = CType(Predicate.CreatePredicate("[Amount] IN (1, 2, 3)".ToExpression(Nothing)), Predicate)
                        pred.Operator = op
                        Return pred.SydadexSql
                    End Function
        Assert.Contains("3", sqlOf(OperatorType.In))
        For Each t In {(OperatorType.ExistInList, OperatorType.In), (OperatorType.BelonsTo, OperatorType.In),
                       (OperatorType.DontExistInList, OperatorType.NotIn), (OperatorType.NotBelonsTo, OperatorType.NotIn)}
            Assert.Equal(sqlOf(t.Item2), sqlOf(t.Item1))
        Next
    End Sub

End Class

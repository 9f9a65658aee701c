Imports Sydadex.Sql
Imports ValmeZo

''' <summary>
''' Predicates saved as SDL and read back, as the filter panel keeps its last accepted filter and a
''' saved query keeps its predicates.
''' </summary>
Public Class PredicateTests

    <Fact>
    Public Sub APredicateSavedAndReadBackKeepsItsOperator()
        Dim saved = Predicate.CreatePredicate("[Importe] BETWEEN 10 AND 50".ToExpression)
        Dim read = Assert.IsType(Of Predicate)(saved.SydadexSerialize.SydadexDeserialize(Of PredicateBase))
        Assert.Equal(OperatorType.Between, read.Operator)
        Assert.Equal("Importe BETWEEN 10 AND 50", read.SydadexSql)
    End Sub

End Class

Imports System.ComponentModel
Imports ValmeZo
Imports ValmeZo.Model
Imports Sydadex.Sql

Public Class UiRulesTests

    ''' <summary>A view model as the panels write them: a loader that ends with a bare RaisePropertyChanged().</summary>
    Private Class InfoLoader
        Inherits NotifyPropertyChanged
        Public Property Info As String
        Public Sub Load()
            Info = "loaded"
            RaisePropertyChanged()
        End Sub
    End Class

    <Fact>
    Public Sub ABareRaisePropertyChangedTellsTheViewsEveryPropertyMayHaveChanged()
        Dim loader As New InfoLoader
        Dim names As New List(Of String)
        AddHandler loader.PropertyChanged, Sub(sender As Object, e As PropertyChangedEventArgs) names.Add(e.PropertyName)
        loader.Load()
        Assert.True(String.IsNullOrEmpty(Assert.Single(names)))
    End Sub

    ''' <summary>
    ''' The filter screens list Greater and Mayor, Less and Min, three names for "in the list" and three for "out of
    ''' the list" as separate choices: each is its own value, written and read back under its name, with the SQL of
    ''' the operator it stands for.
    ''' </summary>
    <Fact>
    Public Sub EachListedFilterOperatorIsReadBackAsItselfAndKeepsItsSql()
        Dim sqlOf = Function(op As OperatorType)
                        Dim pred = CType(Predicate.CreatePredicate("[Amount] IN (1, 2, 3)".ToExpression(Nothing)), Predicate)
                        pred.Operator = op
                        Return pred.SydadexSql
                    End Function
        ' A list operator keeps every value of the list (the filter screens give it check boxes).
        Assert.Contains("3", sqlOf(OperatorType.ContainInList))
        For Each t In {("Mayor", OperatorType.Mayor, OperatorType.Greater), ("MayorEqual", OperatorType.MayorEqual, OperatorType.GreaterEqual),
                       ("Min", OperatorType.Min, OperatorType.Less), ("ExistInList", OperatorType.ExistInList, OperatorType.ContainInList),
                       ("BelonsTo", OperatorType.BelonsTo, OperatorType.ContainInList), ("DontExistInList", OperatorType.DontExistInList, OperatorType.NotContainInList),
                       ("NotBelonsTo", OperatorType.NotBelonsTo, OperatorType.NotContainInList)}
            Dim written = t.Item2.SydadexSerialize()
            Assert.Equal($"'{t.Item1}'", written)
            Assert.Equal(t.Item2, written.SydadexDeserialize(Of OperatorType)())
            Assert.NotEqual(t.Item3, t.Item2)
            Assert.Equal(sqlOf(t.Item3), sqlOf(t.Item2))
        Next
    End Sub

End Class

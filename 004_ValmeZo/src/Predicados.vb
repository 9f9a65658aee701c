' Holds the predicates of an expression and converts whatever is added into a predicate.
' TryNewPredicateFrom accepts an existing predicate, a predicate expression, or an expression
' whose business item is a filter. For anything else it returns Nothing. The AddPredicate
' overloads convert filtered objects and business items before handing them to the base
' collection.
Imports Crono.Sql

Public Class Predicados
    Inherits PredicateCollection

    Sub New(exp As CronoExpression)
        MyBase.New(exp)
    End Sub

    Protected Overrides Function TryNewPredicateFrom(obj As Object) As PredicateBase
        If TypeOf obj Is PredicateBase Then
            Return obj
        Else
            If TypeOf obj Is IExpression Then
                Dim e As IExpression = obj
                If e.IsPredicate Then
                    Return Predicate.CreatePredicate(obj)
                ElseIf e.IsBusinessItem AndAlso e.BusinessItem.EsFiltro Then
                    Return New Predicate(e.BusinessItem.Cast(Of ICommonBusinessItem))
                End If
            End If
        End If
        Return Nothing
    End Function

    Public Overrides Sub AddPredicate(objf As ObjetoFiltrado)
        MyBase.AddPredicate(Predicate.CreatePredicate(objf))
    End Sub
    Public Overrides Sub AddPredicate(o As ICommonBusinessItem)
        MyBase.AddPredicate(Predicate.CreatePredicate(o))
    End Sub

End Class

' Supplies fixed lists of predicate operators, each wrapped in an EnumItem that pairs an
' OperatorType value with its Description() text as the label. The general list and the subquery
' list are built through the shared CreateEnumItem helper.
Imports System.Collections.Generic

Imports ValmeZo
Imports Crono.Sql

Namespace Reports

    ''' <summary>
    ''' Contains method for retrieving the available <see cref="OperatorType">predicate operators</see>.
    ''' </summary>
    Public Class PredicateOperators

        ''' <summary>
        ''' Private, so the class is used only through its shared members and cannot be created from
        ''' outside.
        ''' </summary>
        Private Sub New()

        End Sub

        Public Shared ReadOnly Property Operators As IEnumerable(Of EnumItem(Of OperatorType))
            Get
                ' Every read builds a new array. Three Nothing entries split it into four groups:
                ' equality and greater-than, greater-or-equal and less-than, existence,
                ' containment and list tests, and belongs-to. Code that enumerates the result must
                ' allow for null items.
                Return New EnumItem(Of OperatorType)() _
                {
                    CreateEnumItem(OperatorType.Equals),
                    CreateEnumItem(OperatorType.Different),
                    CreateEnumItem(OperatorType.Greater),
                    CreateEnumItem(OperatorType.Mayor),
                    Nothing,
                    CreateEnumItem(OperatorType.GreaterEqual),
                    CreateEnumItem(OperatorType.MayorEqual),
                    CreateEnumItem(OperatorType.Less),
                    CreateEnumItem(OperatorType.Min),
                    CreateEnumItem(OperatorType.MinEqual),
                    Nothing,
                    CreateEnumItem(OperatorType.Exist),
                    CreateEnumItem(OperatorType.NotExist),
                    CreateEnumItem(OperatorType.Contain),
                    CreateEnumItem(OperatorType.NotContain),
                    CreateEnumItem(OperatorType.ContainInList),
                    CreateEnumItem(OperatorType.NotContainInList),
                    CreateEnumItem(OperatorType.ExistInList),
                    CreateEnumItem(OperatorType.DontExistInList),
                    Nothing,
                    CreateEnumItem(OperatorType.BelonsTo),
                    CreateEnumItem(OperatorType.NotBelonsTo)
                }
            End Get
        End Property

        ''' <summary>
        ''' Retrieves the operators for use in subqueries
        ''' </summary>
        Public Shared ReadOnly Property SubqueryOperators As IEnumerable(Of EnumItem(Of OperatorType))
            Get
                ' Holds only the two subquery existence operators, neither of which appears in
                ' Operators.
                Return New EnumItem(Of OperatorType)() _
                {
                    CreateEnumItem(OperatorType.ExistSubquery),
                    CreateEnumItem(OperatorType.NotExistSubquery)
                }
            End Get
        End Property

        Private Shared Function CreateEnumItem(t As OperatorType)
            ' The display text comes from the operator's Description() result.
            Return New EnumItem(Of OperatorType)(t, t.Description())
        End Function

    End Class
End Namespace

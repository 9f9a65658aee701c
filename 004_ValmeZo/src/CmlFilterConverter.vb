Imports Crono.Sql

''' <summary>
''' Implementa el método Evaluate para el Elemento CmlFilter.
''' Se evaluan los descendientes solo si satisfacen la condición del Filtro.
''' </summary>
<NonTranslatableDescription("FILTER")>
Public Class CmlFilterConverter
    Inherits CmlContainerConverter

    Public Property Expression As IExpression
    Public Sub New(element As ICmlElement)
        MyBase.New(element)
        If Me.Element.Attributes.ContainsKey("Expression") Then
            Me.Expression = Me.Element.Attributes("Expression")
        End If
    End Sub

    ''' <summary>
    ''' With no Expression, children are evaluated with no added predicate.
    ''' </summary>
    Public Overrides Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)
        If Me.Expression Is Nothing Then
            Return MyBase.Evaluate(engine)
        Else
            Try
                engine.PredicateExpressionStack.Push(Me.Expression)
                ' ToList forces evaluation while the predicate is still on the stack. A lazy
                ' sequence would run after the Pop below and miss the filter.
                Return MyBase.Evaluate(engine).ToList
            Finally
                ' Runs even if a child throws, so the stack stays balanced.
                engine.PredicateExpressionStack.Pop()
            End Try
        End If
    End Function
End Class

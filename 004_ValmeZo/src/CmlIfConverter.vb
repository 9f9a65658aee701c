' Renders its child items only when a boolean expression, built once in the constructor from the
' Condition attribute, evaluates to true for the current engine.
Imports System.Xml.Linq
Imports Sydadex.Sql

<NonTranslatableDescription("IF")>
Public Class CmlIfConverter
    Inherits CmlConverter

    Public Property Condition As IExpression(Of Boolean)

    Public Sub New(element As ICmlElement)
        MyBase.New(element)
        ' Unlike the optional attributes in the other converters, Condition is read without a
        ' ContainsKey check.
        Condition = CType(GetType(IExpression(Of Boolean)).CreateFrom(Me.Element.Attributes("Condition"), Nothing), IExpression(Of Boolean))
    End Sub

    Public Overrides Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)
        If Condition.Evaluate(engine) Then
            Return Evaluate(Items, engine)
        End If

        ' A false condition gives an empty sequence, so nothing is rendered.
        Return {}
    End Function
     
End Class

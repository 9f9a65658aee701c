' Renders a view element in one of two ways. When the current request names this element's id, it
' returns the evaluated child items. Otherwise it returns a placeholder div instead of the
' content. The div carries a Knockout "html" binding to an observable named after the id, plus a
' DependsOn attribute that lists the variable names taken from the element's DependsOn expression.
' ViewDiv in the view model converter reads that attribute back.
Imports Sydadex.Sql
<NonTranslatableDescription("VIEW")>
Public Class CmlViewConverter
    Inherits CmlConverter

    Public Sub New(ByVal element As ICmlElement)
        MyBase.New(element)

        ' Without the attribute, DependsOn stays Nothing and VariableNames yields no names.
        If Element.Attributes.ContainsKey("DependsOn") Then
            _DependsOn = CreateFrom(GetType(IExpression(Of IEnumerable)), Element.Attributes("DependsOn"))
        End If
    End Sub

    Friend ReadOnly Property DependsOn As IExpression(Of IEnumerable)

    Public Overrides Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)
        Dim divName = Element.IdAttribute
        Dim IdName = "id"

        ' The matching id is the one that ViewDiv.BindingCode posts as the "id" query parameter.
        If engine.CurrentRequest.RequestedId = divName Then
            Return MyBase.Evaluate(Items, engine)
        Else
            Dim div = <div/>

            If divName IsNot Nothing Then
                div.AddAttribute(IdName, divName)
                div.AddAttribute("data-bind", $"html: {divName}")
                div.AddAttribute(InternalAttributeNames.KnockoutJS)
                ' ViewDiv later splits this value on commas and trims each name.
                div.AddAttribute("DependsOn", VariableNames().JoinComma)
            Else
                ExtensionesDeObject_Sql.SetProperty(div, "data-info", "ID not specified")
            End If
            div.InitNotEmptyTag
            Return {div}
        End If
    End Function

    Private Function VariableNames() As IEnumerable(Of String)
        If DependsOn IsNot Nothing Then
            Dim node = ExtensionesDeIExpression.NodeOf(DependsOn)
            ' A List node contributes each of its arguments, and any other node counts as a
            ' one-item list. Expressions with no variable name are dropped, and repeated names are
            ' kept once.
            Return If(node.Kind = ExpressionNode.NodeKind.List, node.Args, New List(Of ExpressionNode) From {node}).Select(Function(expr) expr.ExtractVariableName()).SkipNulls().Distinct()
        Else
            Return {}
        End If
    End Function

End Class

' Holds a COMPONENT STYLE element's optional Text expression for other code to read. Evaluate
' returns an empty array, so the element renders nothing.
Imports Sydadex.Sql

<NonTranslatableDescription("COMPONENT STYLE")>
Public Class CmlComponentStyleConverter
    Inherits CmlConverter

    Sub New(ByVal element As ICmlElement)
        MyBase.New(element)
        ' Text is set only when the attribute is present; otherwise it stays Nothing.
        If Me.Element.Attributes.ContainsKey("Text") Then
            _Text = CType(GetType(IExpression(Of String)).CreateFrom(Me.Element.Attributes("Text")), IExpression(Of String))
        End If
    End Sub

    Public ReadOnly Property Text As IExpression(Of String)

    Public Overrides Function Evaluate(ByVal engine As EngineContext) As IEnumerable(Of XNode)
        Return {}
    End Function

End Class

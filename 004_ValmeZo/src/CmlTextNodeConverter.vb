' Emits a single text node whose content is the Text attribute's expression evaluated against the
' engine.
Imports Sydadex.Sql

<NonTranslatableDescription("TEXT NODE")>
Public Class CmlTextNodeConverter
    Inherits CmlConverter

    Public Property Text As Sql.IExpression(Of String)

    Public Sub New(element As ICmlElement)
        MyBase.New(element)

        Text = CType(GetType(Sql.IExpression(Of String)).CreateFrom(Me.Element.Attributes("Text"), Nothing), Sql.IExpression(Of String))
    End Sub
    Public Property Data As Sql.IExpression(Of DataTable)

    Public Overrides Iterator Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)

        ' As an iterator, the Text expression is evaluated only when the sequence is enumerated.
        Yield New XText(Text.Evaluate(engine))

    End Function
End Class

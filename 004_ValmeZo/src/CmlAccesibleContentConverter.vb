''' <summary>
''' Shows its child items only when the evaluated Href is a valid absolute URI or the current server
''' authorizes it for the current user, and yields nothing otherwise; Href is parsed once from the
''' element's attribute.
''' </summary>
<NonTranslatableDescription("ACCESIBLE CONTENT")>
Public Class CmlAccesibleContentConverter
    Inherits CmlConverter

    Public Sub New(element As Sql.ICmlElement)
        MyBase.New(element)
        If Me.Element.Attributes.ContainsKey("Href") Then Me.Href = DirectCast(Sql.ExtensionesDeType.CreateFrom(GetType(Sql.IExpression(Of String)), Me.Element.Attributes("Href"), Nothing), Sql.IExpression(Of String))
    End Sub

    Public Property Href As Sql.IExpression(Of String)

    Public Overrides Function Evaluate(engine As EngineContext) As IEnumerable(Of Xml.Linq.XNode)

        Dim hr As String = Me.Href?.Evaluate(engine)

        ' Any missing request, server or user makes the chain Nothing, which If(..., False) counts
        ' as not authorized.
        If hr.IsValidAbsoluteUri OrElse If(engine.CurrentRequest?.CurrentServer?.IsAuthorized(hr, engine.CurrentRequest?.CurrentUser), False) Then
            Return Me.Evaluate(Me.Items, engine)
        Else
            Return {}
        End If

    End Function

End Class

' Turns an ACTION element into server-side work plus an HTTP reply. Execute builds an EngineAction
' from each child item and runs them in document order. If a CallBack expression is set and the
' current request has a URI, it returns a 301 redirect to the callback location. Otherwise it
' answers with the Executed text and status 202 Accepted. Evaluate yields no nodes, so the element
' adds nothing to rendered output.
Imports Sydadex.Sql
Imports System.Net
Imports System.Net.Http

<NonTranslatableDescription("ACTION")>
Public Class CmlActionConverter
    Inherits CmlConverter

    Public Property CallBack As IExpression(Of String)

    Sub New(ByVal element As ICmlElement)
        MyBase.New(element)
        ' CallBack is only parsed when the attribute exists; otherwise it stays Nothing and
        ' Execute never redirects.
        If Me.Element.Attributes.ContainsKey("CallBack") Then
            CallBack = CType(GetType(IExpression(Of String)).CreateFrom(Me.Element.Attributes("CallBack")), IExpression(Of String))
        End If
    End Sub

    ''' The inner elements are converted to actions
    Public Function GetActions() As IEnumerable(Of EngineAction)
        Return Element.Items.EmptyIfNull().Select(Function(i) CreateInstance(Of EngineAction)(i))
    End Function

    ''' Evaluates the expandable elements inside this action
    Public Function Execute(ByVal engine As EngineContext) As HttpResponseMessage
        ' Actions are rebuilt from the items on every call, and each one finishes before the
        ' redirect is computed.
        For Each action In GetActions.ToList()
            action.Execute(engine)
        Next

        Dim currentUri As Uri = engine.CurrentRequest?.RequestedUri

        If Not CallBack Is Nothing AndAlso Not currentUri Is Nothing Then
            Dim location As String = CallBack.Evaluate(engine)
            Dim transformedUri As String = TransformUri(location, engine)
            ' A relative result such as "list?page=2" resolves against the current request URI, so
            ' it stays on the same host and path base.
            Dim requestedUri = New Uri(currentUri, transformedUri)

            Dim response = New HttpResponseMessage() With {
                .StatusCode = HttpStatusCode.Moved
            }
            response.Headers.Location = requestedUri
            Return response
        End If
        Return Language.Literals.Executed.ToTextResponse(Net.HttpStatusCode.Accepted)
    End Function

    Public Overrides Iterator Function Evaluate(ByVal engine As EngineContext) As IEnumerable(Of XNode)

    End Function

End Class

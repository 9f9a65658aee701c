' Redirects the response body to an in-memory stream while later middleware runs, then saves the
' result on the context before sending it to the client.
Imports Microsoft.AspNetCore.Http

Imports ValmeZo

Public Class BufferingMiddleware
    Private ReadOnly NextMiddleware As RequestDelegate

    Public Sub New([next] As RequestDelegate)
        NextMiddleware = [next]
    End Sub

    Public Async Function Invoke(context As HttpContext) As Task
        Dim body = context.Response.Body
        Using response = New IO.MemoryStream()

            ' Later middleware now writes into the buffer, not the network stream.
            context.Response.Body = response
            Await Me.NextMiddleware.Invoke(context)

            Dim httpResponse = context.Response.ToHttpResponseMessage
            context.Save(httpResponse)

            ' The buffered output then goes to the client.
            context.Response.Body = body
            ' Writing left the position at the end, so without rewinding nothing would be copied.
            response.Position = 0
            Await response.CopyToAsync(body)

        End Using

    End Function

End Class

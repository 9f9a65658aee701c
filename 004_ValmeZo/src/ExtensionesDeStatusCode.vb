' Formats HTTP status codes as display text and turns them into response messages.
Imports System.Net

Public Module ExtensionesDeStatusCode

    <System.Runtime.CompilerServices.Extension>
    Public Function NumberAndText(status As HttpStatusCode) As String
        Dim num = CType(status, Integer)
        Dim txt = status.ToString()
        ' For HttpStatusCode.NotFound this gives "404 NotFound". When IsSuccessStatusCode is
        ' false, the result is prefixed as "Error 404 NotFound".
        Dim ret = $"{num} {txt}"
        If status.IsSuccessStatusCode Then Return ret
        Return $"Error {ret}"
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function ToHttpResponseMessage(status As HttpStatusCode, Optional msg As String = Nothing) As Net.Http.HttpResponseMessage
        Dim code = CType(status, Integer)
        ' Only the 401 branch uses msg; the other branches ignore it.
        If msg Is Nothing Then msg = status.ToString
        ' 404 and 500 return fixed HTML resources, 401 returns formatted text, and every other
        ' code returns its NumberAndText as plain text.
        Select Case code
            Case HttpStatusCode.Unauthorized : Return String.Format(Language.Literals.ErrorParameterParameter, code, msg).ToTextResponse(status)
            Case HttpStatusCode.NotFound : Return CommonResources.Response404.ToHtmlResponseMessage(status)
            Case HttpStatusCode.InternalServerError : Return CommonResources.Response500.ToHtmlResponseMessage(status)
            Case Else : Return status.NumberAndText().ToTextResponse(status)
        End Select
    End Function

End Module

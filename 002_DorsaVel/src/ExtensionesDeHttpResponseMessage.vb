' Shows an HTTP response to the user by its content MIME type: HTML and XML in a text panel, plain
' text in a box, anything else as a status message. A failure while showing it is reported with
' the exception.
Imports System.Net.Http
Imports ValmeZo
Imports ValmeZo.ExtensionesDeHttpResponseMessage
Imports ValmeZo.Language
Imports DorsaVel.Paneles
Imports Crono.Sql

Public Module ExtensionesDeHttpResponseMessage

    <Runtime.CompilerServices.Extension()> Public Sub ShowResult(response As HttpResponseMessage)
        Try
            Select Case response.ContentMimeType
                Case MimeType.HTML, MimeType.XML
                    PanelTexto.Show(response.StringContent, True)
                Case MimeType.Text
                    Box(response.StringContent)
                Case Else
                    ' CType gives the numeric code next to the enum name, for example 404 followed
                    ' by NotFound.
                    Box(String.Format(ValmeZo.Language.Literals.TheRequestToParameterBetweenParenthesesWasResolvedWithTheCodeColonParameterParameter, response.RequestMessage.RequestUri, CType(response.StatusCode, Integer), response.StatusCode))
            End Select
        Catch ex As Exception
            Box(String.Format(ValmeZo.Language.Literals.ErrorDisplayingRequestResultParameterBetweenQuotes, response.RequestMessage.RequestUri), ex)
        End Try
    End Sub
End Module

' Builds an HTTP response for a file node from the first attribute it finds, checked in order:
' inline base64, then a local path, then a URL. Evaluate only defers to the generic base
' evaluation.
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports Crono.Sql
Imports ValmeZo.Language

''' <summary>
''' Implementa el método Evaluate para el Elemento CmlFile.
''' La propiedad Valor se expande usando los diccionarios de la pila de ejecución y se convierte en un <see cref="HttpResponseMessage"/> que recibe el Estado 200.
''' </summary>
<NonTranslatableDescription("FILE")>
Public Class CmlFileConverter
    Inherits CmlGenericConverter

    Public Sub New(element As ICmlElement)
        MyBase.New(element)
    End Sub

    Public Overrides Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)
        Return MyBase.Evaluate(engine)
    End Function

    Public Shared Function GetResponse(base64node As XNode) As HttpResponseMessage
        ' Callers must check IsFileNode first; any other node throws instead of returning a
        ' response.
        If Not base64node.IsFileNode Then Throw New NotExpectedException(Literals.ItMustOnlyBeCalledIfTheNodeIsFile)
        Dim element = CType(base64node, XElement)
        Dim encoded = element.GetAttribute("base64")
        Dim path = element.GetAttribute("path")
        Dim url = element.GetAttribute("url")
        If encoded IsNot Nothing Then
            ' Taking the text after the last comma strips a data URI header, so
            ' "data:image/png;base64,AAAA" decodes only "AAAA", and plain base64 with no comma is
            ' decoded whole.
            Dim bytes = Convert.FromBase64String(encoded.Split(",").Last())
            Dim text = Encoding.UTF8.GetString(bytes)
            Dim t = MimeType.Unknown.DescriptionAttribute
            If encoded.StartsWith("data:") Then
                ' For that example, "data:image/png" before the first semicolon, then the part
                ' after its colon, gives the content type "image/png".
                t = encoded.Split(";").First.Split(":").Last
            End If
            Dim content = New ByteArrayContent(bytes)
            content.Headers.Add(HttpRequestHeader.ContentType.HeaderCode, t)
            Return New HttpResponseMessage With {.Content = content}
        End If
        If path IsNot Nothing Then
            Dim file = path.ToFileInfo(Nothing)
            Return file.ToHttpResponse
        End If
        If url IsNot Nothing Then
            Dim uri = url.ToAbsoluteUri
            Dim file = uri.TryReadAllBytes()
            ' Bytes read from a URL are always labelled as octet-stream, whatever the remote
            ' content is.
            Return file.ToHttpResponse(MimeType.OctetStream)
        End If
        ' Reached only when none of the three attributes is present.
        Return HttpStatusCode.NotFound.ToHttpResponseMessage(Nothing)
    End Function
End Class

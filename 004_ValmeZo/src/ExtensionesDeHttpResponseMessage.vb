' Reads HttpResponseMessage content as a string, as XML or as a deserialized object, inspects its
' content type, and flattens its headers into a dictionary. StringContent waits on the async read,
' and XmlContent and To both build on it.
Imports Crono.Sql
Imports System.Runtime.CompilerServices
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Web
Imports System.Xml.Linq

Public Module ExtensionesDeHttpResponseMessage

    ''' <returns>Contenido string de <paramref name="response"/></returns>
    <Extension>
    Public Function StringContent(response As HttpResponseMessage) As String
        Return response?.Content.ReadAsStringAsync.Result
    End Function

    ''' <returns>Contenido del <paramref name="response"/> como <see cref="XDocument"/></returns>
    <Extension()>
    Public Function XmlContent(response As HttpResponseMessage) As XDocument
        Return response.StringContent.ToXml
    End Function

    <Extension()>
    Public Function ContentType(response As HttpResponseMessage) As String
        Return response.Content?.ContentType
    End Function

    <Extension()>
    Public Function IsJson(response As HttpResponseMessage) As Boolean
        ' Only this exact string counts, so JSON with a different charset, or with no charset, is
        ' not detected.
        Return response.ContentType = "application/json; charset=utf-8"
    End Function

    <Extension()>
    Public Function ContentMimeType(msg As HttpResponseMessage) As MimeType
        Return New ContentTypeString(msg.ContentType).ContentMimeType
    End Function

    <Extension()>
    Public Function DictionaryHeader(message As HttpResponseMessage) As Dictionary(Of String, String)
        Dim rslt As New Dictionary(Of String, String)
        For Each prop In message.Headers
            ' Several values of one header are joined into a single comma-separated string;
            ' content headers are not part of message.Headers.
            rslt.Add(prop.Key, prop.Value.JoinComma)
        Next
        Return rslt
    End Function

    <Extension>
    Public Function [To](Of T)(response As HttpResponseMessage) As T
        ' When the message itself is a T, it is returned cast; otherwise its body is read as JSON
        ' into T.
        If TypeOf response Is T Then
            Return response.Cast(Of T)
        Else
            Return response.StringContent.JsonDeserialize(Of T)
        End If
    End Function
End Module

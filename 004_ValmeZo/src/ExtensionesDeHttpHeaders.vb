' Extension methods that read and write a few HTTP headers on ASP.NET Core header dictionaries,
' and map request-header enum values to their wire names. Readers return Nothing when the header
' is missing, and setters skip Nothing values. A custom marker header flags a response that
' carries a Sydadex web exception.
Imports Sydadex.Sql
Imports Microsoft.AspNetCore.Http
Imports System.Net.Http.Headers
Imports System.Runtime.CompilerServices

Public Module ExtensionesDeHttpHeaders

    Const LocationHeader As String = "Location"
    Const UserAgentHeader As String = "User-Agent"
    Const ContentDispositionHeader As String = "Content-Disposition"

    <Extension()> Function UserAgent(headers As IHeaderDictionary) As String
        ' StringValues.ToString joins several values with commas, so a repeated header comes back
        ' as one string.
        If headers.ContainsKey(UserAgentHeader) Then
            Return headers(UserAgentHeader).ToString
        Else
            Return Nothing
        End If
    End Function

    <Extension()> Sub SetUserAgent(headers As IHeaderDictionary, userAgent As String)
        ' Add on a key that is already present throws, so each setter here may run only once per
        ' dictionary.
        If userAgent IsNot Nothing Then headers.Add(UserAgentHeader, New Microsoft.Extensions.Primitives.StringValues(userAgent))
    End Sub

    <Extension()> Function Location(headers As IHeaderDictionary) As Uri
        If headers.ContainsKey(LocationHeader) Then
            Return headers(LocationHeader).ToString.ToUri
        Else
            Return Nothing
        End If
    End Function

    <Extension()> Function IsSydadexWebException(headers As IHeaderDictionary) As Boolean
        ' Only the presence of the marker counts; its value is never read.
        Return headers.ContainsKey("X-SydadexWebException")
    End Function

    <Extension()> Sub SetSydadexWebException(headers As IHeaderDictionary)
        ' A second call throws, because Add does not replace an existing key.
        headers.Add("X-SydadexWebException", New Microsoft.Extensions.Primitives.StringValues("X-SydadexWebException"))
    End Sub

    <Extension()> Sub SetLocation(headers As IHeaderDictionary, location As Uri)
        If location IsNot Nothing Then headers.Add(LocationHeader, New Microsoft.Extensions.Primitives.StringValues(location.ToString))
    End Sub

    <Extension()> Sub SetContentDisposition(headers As IHeaderDictionary, content As ContentDispositionHeaderValue)
        If content IsNot Nothing Then headers.Add(ContentDispositionHeader, New Microsoft.Extensions.Primitives.StringValues(content.ToString))
    End Sub

    ''' <summary>
    ''' The name the header has on the wire: ContentType gives "Content-Type", Te gives "TE" and
    ''' ContentMd5 gives "Content-MD5".
    ''' </summary>
    <Extension()> Function HeaderCode(header As Net.HttpRequestHeader) As String
        ' Splitting on case changes alone would give Te and Content-Md5, so these two get their
        ' exact forms.
        Select Case header
            Case Net.HttpRequestHeader.Te : Return "TE"
            Case Net.HttpRequestHeader.ContentMd5 : Return "Content-MD5"
        End Select
        ' Puts a hyphen between a lowercase letter and the capital that follows. For example,
        ' IfModifiedSince becomes If-Modified-Since, and Host stays unchanged.
        Return Text.RegularExpressions.Regex.Replace(header.ToString, "(?<=[a-z])(?=[A-Z])", "-")
    End Function

End Module

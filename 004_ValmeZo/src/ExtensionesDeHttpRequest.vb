' Reads ASP.NET Core request data: the query string laid out for logging, the root URI, the body
' as text or deserialized into a type, and whether the method is GET or POST. The body helpers all
' go through ContentString.
Imports Crono.Sql
Imports System.Runtime.CompilerServices
Imports System.IO
Imports Microsoft.AspNetCore.Http

Public Module ExtensionesDeHttpRequest



    <Extension>
    Public Function GetNormalizedQueryStringForLog(request As HttpRequest) As String
        ' Each parameter appears as "key= value", with a blank line between parameters and each
        ' value passed through TryUnzip first.
        Return NormalizedQueryString(request, Environment.NewLine & Environment.NewLine, "= ", True)
    End Function

    Private Function NormalizedQueryString(request As HttpRequest, paramSeparator As String, valueSeparator As String, unzipParameters As Boolean) As String
        If request Is Nothing Then Return Nothing
        Dim formatter = Function(value As String) value
        If unzipParameters Then formatter = Function(value As String) value.TryUnzip
        ' The query's StringValues become a single string when passed to the formatter, so a
        ' repeated key shows all its values joined by commas.
        Dim rslt = request.Query.Keys.Select(Function(key) $"{key}{valueSeparator}{formatter(request.Query(key))}")
        Return String.Join(paramSeparator, rslt)
    End Function

    <Extension>
    Public Function RootUri(request As HttpRequest) As Uri
        ' Only the scheme, host and path base are combined, so the request path and the query are
        ' left out.
        Return $"{request.Scheme}://{request.Host.ToUriComponent}{request.PathBase.ToUriComponent}".ToUri
    End Function

    <Extension>
    Public Function ReadToEnd(stream As Stream) As String
        Using reader As StreamReader = New StreamReader(stream)
            ' An empty body becomes Nothing so callers only need a null check; disposing the
            ' reader also disposes the request stream.
            Return reader.ReadToEndAsync.Result.NullIfEmpty
        End Using
    End Function

    <Extension>
    Public Function ContentString(request As HttpRequest) As String
        Dim stream = request.Body
        If stream Is Nothing Then Return Nothing
        Return stream.ReadToEnd
    End Function

    <Extension>
    Public Function JsonDeserialize(Of T)(request As HttpRequest) As T
        Dim value As String = request.ContentString
        If value.IsNullOrEmpty Then Return Nothing
        Return value.JsonCronoDeserialize(Of T)
    End Function

    <Extension>
    Public Function CronoDeserialize(Of T)(request As HttpRequest) As T
        Dim value As String = request.ContentString
        If value Is Nothing Then Return Nothing
        Return value.CronoDeserialize(Of T)
    End Function

    <Extension>
    Public Function IsPost(req As HttpRequest) As Boolean
        Return req.Method.ToUpper = "POST"
    End Function

    <Extension>
    Public Function IsGet(req As HttpRequest) As Boolean
        Return req.Method.ToUpper = "GET"
    End Function

End Module

' Extension methods on Uri that rewrite addresses as text (queries, anchors, directories,
' segments, file names) and fetch what they point to over HTTP, from cloud drives or from local
' files. The text helpers lean on one another. ToAbsoluteUri resolves a relative address against a
' placeholder host so that properties needing an absolute Uri can be read, and query edits are
' parsed by QueryString and QueryParametersDictionary, then rebuilt by AddQuery. Network calls
' build a fresh client through ClientFor; the text-returning ones go through Send and SendForText,
' which turn an error status into SydadexWebException. Two module-level dictionaries keyed by the
' address text keep component groups and server information between calls.
Imports System.Collections.Concurrent
Imports System.Collections.Specialized
Imports System.IO
Imports System.Net.Http
Imports System.Runtime.CompilerServices
Imports System.Text.Json
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports Microsoft.AspNetCore.Http
Imports Microsoft.AspNetCore.WebUtilities
Imports Microsoft.Extensions.Primitives
Imports Microsoft.VisualBasic
Imports CoreModule = Sydadex.Sql.CoreModule


Public Module ExtensionesDeUri
    ''' <summary>
    ''' Placeholder base that lets a relative address be read through properties that only work on
    ''' absolute addresses; its own query is empty, so GetQueryPart of Nothing gives "".
    ''' </summary>
    Private ReadOnly DummyAbsolute As Uri = New Uri("http://dummy.com")
    ''' <summary>
    ''' Component groups read by CmlComponentGroup, keyed by the address text; the shown code never
    ''' removes an entry, so a file changed at the same address is not read again.
    ''' </summary>
    Private ReadOnly DicComponents As ConcurrentDic(Of String, CmlComponentGroup) = New ConcurrentDic(Of String, CmlComponentGroup)

    ''' <summary>
    ''' Fetches with GET through DownloadStringFromServer, so the current web token's authorization
    ''' header is sent, then deserializes the text.
    ''' </summary>
    Function SydadexDeserialize(Of T)(uri As Uri) As T
        Return DownloadStringFromServer(uri, HttpMethod.Get, Nothing).SydadexDeserialize(Of T)()
    End Function

    ''' <summary>
    ''' Builds one "name=value" item per variable: without an engine connection the value is the
    ''' expression's SQL text, with one it is the evaluated result serialized; the items are joined
    ''' by "," and passed through Entreparentesis and Zip into the single query parameter "p".
    ''' </summary>
    <Extension()>
    Function AddServiceParameters(uri As Uri, ServiceParameters As IEnumerable(Of ISqlVariable), engine As EngineContext) As Uri
        If ServiceParameters.Count = 0 Then Return uri
        Dim r As List(Of String) = (From v In ServiceParameters
                Select $"{v.Name}={If(engine?.Connection Is Nothing, v.Expression.SydadexSql(), SydadexConvert.SydadexSerialize(v.Expression.Evaluate(engine)))}").ToList
        Dim cadena As String = r.Join(",").Entreparentesis
        Return uri.AddQuery("p", cadena.Zip)
    End Function

    <Extension()>
    Public Function RemoveParameter(uri As Uri, name As String) As Uri
        ' The anchor is saved before anything else, because the address rebuilt without query and
        ' anchor would lose it; the remaining parameters are then added back one by one and the
        ' anchor re-attached. A name not present returns the same object.
        Dim pars = uri.QueryParametersDictionary
        If pars.ContainsKey(name) = False Then Return uri
        Dim anchor = GetAnchor(uri)
        uri.RemoveQueryAndAnchor()
        pars.Remove(name)
        Return uri.RemoveQueryAndAnchor().AddQuery(pars).AddAnchor(anchor)
    End Function

    <Extension()>
    Function AddQuery(uri As Uri, dic As IDictionary(Of String, String)) As Uri
        ' EmptyIfNull lets a Nothing dictionary leave the address as is; each pair goes through
        ' the single-parameter AddQuery, so its encoding and duplicate-name rules apply to every
        ' pair.
        For Each v In dic.EmptyIfNull
            uri = uri.AddQuery(v.Key, v.Value)
        Next
        Return uri
    End Function

    <Extension()>
    Function BaseUri(uri As Uri) As Uri
        Return New Uri(uri, "/")
    End Function

    <Extension()>
    Function IsPath(uri As Uri, absolutePath As String) As Boolean
        ' Nothing stands for the root. Both paths are compared with a leading "/", then, failing
        ' an exact match, without trailing "/": for "a/" against AbsolutePath "/a", "a/" becomes
        ' "/a/", differs, but both trim to "/a", so the result is True.
        If absolutePath Is Nothing Then
            absolutePath = "/"
        ElseIf absolutePath.StartsWith("/") = False Then
            absolutePath = "/" & absolutePath
        End If
        Return uri.AbsolutePath = absolutePath OrElse uri.AbsolutePath.TrimEndString("/") = absolutePath.TrimEndString("/")
    End Function

    <Extension()>
    Function AddQuery(uri As Uri, name As String, value As String) As Uri
        ' A relative address is prefixed with a throwaway host, given the parameter as an absolute
        ' one, and the prefix cut off again: "p/q.html" with x=1 gives "p/q.html?x=1".
        If uri.IsAbsoluteUri = False Then
            Dim b = "http://xx.com/"
            Return New Uri(New Uri(b & uri.ToString).AddQuery(name, value).ToString.Substring(b.Length), UriKind.Relative)
        End If
        Dim builder As New UriBuilder(uri)
        ' The existing parameters are parsed (decoded) and the whole query is rewritten
        ' url-encoded with the new pair last; repeated values of one name have already been
        ' reduced to the first, and a name already present makes Dictionary.Add throw
        ' ArgumentException.
        Dim parameters = uri.QueryParametersDictionary
        parameters.Add(name, value)
        builder.Query = parameters.Select(Function(item) $"{item.Key.UrlEncode}={item.Value.UrlEncode}").Join("&")
        Return builder.Uri
    End Function

    <Extension()>
    Public Function FullName(uri As Uri) As String
        Return uri.ToString
    End Function

    <Extension()>
    Function TryDownloadString(uri As Uri, Optional authHeader As String = Nothing) As String
        Return CoreModule.Try(Of String)(Function() uri.DownloadString(authHeader), Nothing)
    End Function
    <Extension()>
    Function TryDownloadStringFromServer(uri As Uri, method As HttpMethod) As String
        Return CoreModule.Try(Of String)(Function() DownloadStringFromServer(uri, method), Nothing)
    End Function

    Public Function DownloadStringFromServer(uri As Uri, method As HttpMethod, Optional postContent As String = Nothing) As String

        Dim r As String
        ' The token of WebToken.Current, when there is one, is sent as the Authorization header in
        ' both branches.
        Dim authHeader As String = WebToken.Current?.AuthorizationHeader

        ' Any method other than GET is sent as POST with the text as JSON content, so a PUT or
        ' DELETE passed here still goes out as POST.
        If method Is HttpMethod.Get Then
            r = uri.HttpGet(authHeader)
        Else
            Dim content = postContent.ToStringContent(MimeType.json, Nothing)
            r = uri.HttpPost(content, authHeader)
        End If
        Return r

    End Function

    <Extension()>
    Function DownloadDataTable(uri As Uri, method As HttpMethod, Optional postContent As String = Nothing) As DataTable

        Dim xml As String
        ' SydadexWebException passes through unchanged so the caller still sees status and body;
        ' any other failure is wrapped with the address in the message.
        Try
            xml = DownloadStringFromServer(uri, method, postContent)
        Catch ex As SydadexWebException
            Throw
        Catch ex As Exception
            Throw New SydadexException(String.Format(Literals.CouldNotAccessToParameter, uri.ToString), ex, False)
        End Try
        Dim r = xml.ToDataTable
        ' AcceptChanges marks every loaded row Unchanged, so a later GetChanges reports only edits
        ' made after the download.
        r.AcceptChanges()
        Return r
    End Function

    <Extension()>
    Function RemoveAnchor(url As Uri) As Uri
        If CBool(url.HasAnchor) Then
            ' Everything before the first "#" is kept and parsed back into a Uri.
            Return url.ToString.Split("#").First.ToUri
        End If
        Return url
    End Function

    <Extension()>
    Public Function AbsolutePathWithoutQueryString(url As Uri) As String
        Return url.RemoveAnchor.ToString.Split("?").First()
    End Function

    <Extension()>
    Public Function RemoveQueryAndAnchor(url As Uri) As Uri
        Return url.AbsolutePathWithoutQueryString.ToUri
    End Function

    <Extension()>
    Public Function HasAnchor(url As Uri) As String
        Return CStr(NotIsNullOrEmpty(url.GetAnchor))
    End Function

    <Extension>
    Public Function GetAnchor(url As Uri) As String
        Dim s = url.ToString
        If s.Contains("#"c) Then
            Return s.Substring(FindString(s, "#") - 1)
        End If
        Return String.Empty
    End Function

    <Extension>
    Public Function AddAnchor(url As Uri, anchor As String) As Uri
        anchor = anchor?.TrimStart("#"c)
        If anchor.IsNullOrEmpty Then Return url
        Return $"{url}#{anchor}".ToUri
    End Function

    <Extension>
    Function GetQueryAndAnchor(url As Uri) As String
        Return url.GetQueryPart & url.GetAnchor
    End Function

    <Extension>
    Public Function GetPathQueryAndAnchor(url As Uri) As String
        ' An absolute address keeps PathAndQuery plus the anchor text; a relative one is resolved
        ' against the placeholder host and handled the same way, so no host appears in the result.
        If url.IsAbsoluteUri Then
            Dim anchor = ""
            If url.ToString.Contains("#"c) Then
                anchor = url.ToString.Substring(url.ToString.FindString("#") - 1)
            End If
            Return url.PathAndQuery & anchor
        End If
        Return GetPathQueryAndAnchor(ToAbsoluteUri(url))

    End Function

    <Extension()>
    Public Function DirectoryUri(uri As Uri) As Uri
        ' AbsolutePath only exists on an absolute Uri (a relative one throws
        ' InvalidOperationException); the root has no parent and gives Nothing.
        If uri.AbsolutePath = "/" Then Return Nothing
        Dim path = uri.ToString.Trim("/"c)
        path = path.Split("/").AllButLast.Join("/")
        Return New Uri($"{path}/")
    End Function

    <Extension()>
    Public Function ToDirectoryUri(absoluteUri As Uri) As Uri
        ' The trailing "/" makes a later resolution append to the last segment instead of
        ' replacing it, which CombineUrl depends on.
        If absoluteUri.IsDirectoryUri = False Then
            Return New Uri(absoluteUri.ToString & "/")
        End If
        Return absoluteUri
    End Function

    <Extension()>
    Public Function IsDirectoryUri(url As Uri) As Boolean
        Dim absolutePath = url.GetAbsolutePath

        Return absolutePath = String.Empty OrElse absolutePath.EndsWith("/")

    End Function

    <Extension()>
    Public Function IsInternal(url As Uri) As Boolean
        ' Only relative addresses that begin with "#", i.e. anchors within the same page, count as
        ' internal.
        Return url.IsAbsoluteUri = False AndAlso url.ToString.StartsWith("#")
    End Function

    <Extension()>
    Public Function CombineUrl(url As Uri, path As String) As Uri
        If url.IsAbsoluteUri Then
            Return New Uri(url.ToDirectoryUri, path)
        End If

        Dim aux As Uri = New Uri("http://www.dummy.com")
        aux = New Uri(aux, url.ToString.TrimEnd("/"c) & "/")
        aux = New Uri(aux, path)

        ' Input without a leading "/" loses the one the path gained, so "a/b" plus "c" gives
        ' "a/b/c", while "/a/b" plus "c" keeps "/a/b/c".
        If url.ToString.StartsWith("/") = False Then
            Return New Uri(aux.GetPathQueryAndAnchor.TrimStart("/"c), UriKind.Relative)
        End If
        ' A protocol-relative url ("//host/a") keeps its host: "//host/a" plus "c" gives "//host/a/c".
        If url.ToString.StartsWith("//") Then Return New Uri("//" & aux.Authority & aux.GetPathQueryAndAnchor, UriKind.Relative)

        Return New Uri(aux.GetPathQueryAndAnchor, UriKind.Relative)


    End Function


    <Extension()>
    Public Function CombineUrl(url As Uri, relativeUrl As Uri) As Uri
        ' Only a relative second address is combined; an absolute one gives Nothing.
        If relativeUrl.IsRelative Then Return url.CombineUrl(relativeUrl.ToString)
        Return Nothing
    End Function

    <Extension()>
    Public Function IsRelative(url As Uri) As Boolean
        Return url.IsAbsoluteUri = False
    End Function

    Private Function ToAbsoluteUri(url As Uri) As Uri
        ' Nothing maps to the placeholder itself, so callers reading its path or query get the
        ' root and an empty query.
        If url Is Nothing Then Return DummyAbsolute
        If url.IsAbsoluteUri Then Return url
        Return New Uri(DummyAbsolute, url.ToString)
    End Function

    <Extension()>
    Function GetQueryPart(url As Uri) As String
        Return ToAbsoluteUri(url).Query
    End Function

    <Extension()>
    Function GetQueryAsNameValueCollection(url As Uri) As NameValueCollection
        Return url.GetQueryPart.ToUrlParametersValueCollection
    End Function

    <Extension()>
    Function ToQueryStringExpressionDictionary(url As Uri) As ExpressionDictionary
        Return url.GetQueryAsNameValueCollection.ToExpressionDictionary
    End Function

    <Extension()>
    Function GetSegments(Uri As Uri) As IEnumerable(Of String)

        ' Nothing gives one empty segment, so GetFilename returns "" instead of failing.
        If Uri Is Nothing Then
            Return New String() {""}
        End If

        If Uri.IsAbsolute Then
            Return Uri.GetAbsolutePath.UrlDecode.Split("/")
        End If

        ' Relative text has backslashes turned into "/", leading slashes trimmed, query and anchor
        ' cut and "." segments dropped: "./x\y.png?z=1" gives {"x","y.png"}.
        Dim aux = FixSlashes(Uri.ToString).Split("?").First.Split("#").First.Split("/")
        Dim segmentos = aux.Where(Function(s) s <> ".")
        ' When every segment was dropped, as for ".", one empty segment is returned so callers
        ' taking Last still get a value.
        If segmentos.Count = 0 Then
            Return New String() {String.Empty}
        End If
        Return segmentos

    End Function

    Private Function FixSlashes(relativeUri As String) As String
        Return relativeUri.Replace("\", "/").TrimStart("/"c)
    End Function

    <Extension()>
    Public Function GetFilename(Uri As Uri) As String

        ' The last segment, which is "" for an address ending in "/"; IsSelfUri and
        ' DownloadIfNotExistsTo rely on this.
        Return Uri.GetSegments.Last

    End Function

    <Extension()>
    Function IsImage(uri As Uri) As Boolean
        ' Only the text after the last "." is compared, upper-cased, with JPG and PNG: "a.jpeg"
        ' gives False, and a name without a dot is compared whole.
        Return uri.GetFilename.Split(".").Last.ToUpper.IsIn("JPG", "PNG")
    End Function

    <Extension()>
    Public Function GetAbsolutePath(Uri As Uri) As String

        ' Backslashes are normalized and the leading "/" removed, giving the relative-style path
        ' that GetSegments and IsDirectoryUri split and test.
        Return ToAbsoluteUri(Uri).AbsolutePath.Replace("\"c, "/"c).TrimStart("/"c)

    End Function

    <Extension()>
    Public Function GetDirectory(Uri As Uri) As String

        Return Uri.GetSegments.AllButLast.Join("/")

    End Function

    <Extension()>
    Function GetDirectoryName(Uri As Uri) As String

        Return Uri.GetDirectory.Split("/").Last

    End Function


    <Extension()>
    Public Function GetFileNameWithoutExtension(Uri As Uri) As String
        Return Path.GetFileNameWithoutExtension(Uri.GetFilename)
    End Function

    <Extension()>
    Public Function GetExtension(Uri As Uri) As String
        Return Path.GetExtension(Uri.GetFilename)
    End Function

    <Extension()>
    Public Function IsSelfUri(Uri As Uri) As Boolean

        Return Uri.GetFilename = String.Empty

    End Function

    <Extension()>
    Public Function AttachQueryToFileName(uri As Uri) As Uri
        ' Uses the address's own query, so an address without one comes back unchanged.
        Return uri.AttachQueryToFileName(uri.GetQueryPart)
    End Function

    <Extension()>
    Public Function AttachExtensionToFileName(uri As Uri) As Uri
        Dim s As PathString = uri.ToString
        ' Path.HasExtension looks at the last name in the whole address text: "a/b" becomes
        ' "a/b.html" and "a/b.htm" is left as is.
        If Path.HasExtension(uri.ToString) = False Then
            Return (uri.ToString + ".html").ToUri
        End If
        Return uri
    End Function

    <Extension()>
    Public Function AttachQueryToFileName(uri As Uri, query As String) As Uri
        If query.IsNullOrEmpty Then Return uri
        ' The query is hashed with MD5 and its first 8 characters, after "--", go before the
        ' extension, so "page.html?x=1" becomes "page--" plus those characters plus ".html", one
        ' file name per distinct query; the anchor is kept at the end.
        Dim hash = "--" & MD5(query).Left(8)
        Dim sFileName = $"{uri.GetFileNameWithoutExtension}{hash}{uri.GetExtension}{uri.GetAnchor}"
        ' For an absolute address, resolving the new name replaces the last segment and drops the
        ' query; a relative one is rebuilt from its directory segments, which hold no query
        ' either.
        If uri.IsAbsolute Then
            Return New Uri(uri, sFileName)
        End If
        Dim allSegments = uri.GetSegments.AllButLast.Concat({sFileName})
        Return String.Join("/", allSegments).ToUri
    End Function


    <Extension()>
    Function AbsolutePathString(uri As Uri) As PathString
        Return uri.GetAbsolutePath.ToPathString
    End Function
    <Extension()>
    Function ToUriLocation(uri As Uri) As UriLocation
        Return New UriLocation(uri)
    End Function

    <Extension()>
    Function GetServerPart(uri As Uri) As String
        Return $"{uri.Scheme}://{uri.Authority}"
    End Function

    <Extension()>
    Public Function ToDrive(uri As Uri) As IDrive
        ' Only the s3 and github schemes map to drives, built by Create from the drive interface
        ' and the address; relative addresses and other schemes give Nothing, and ToLocation then
        ' gives Nothing too.
        If uri.IsAbsoluteUri = False Then Return Nothing
        If uri.Scheme = CustomProtocols.s3.ToString Then
            Return Create(GetType(IAmazonS3Bucket), uri)
        ElseIf uri.Scheme = CustomProtocols.github.ToString Then
            Return Create(GetType(IGitHubDrive), uri)
        End If

        Return Nothing
    End Function

    <Extension()>
    Public Function ToLocation(uri As Uri) As IFileLocation
        ' The local path without its leading slash becomes the path inside the drive.
        Return uri.ToDrive?.CreateFileLocation(uri.LocalPath.TrimStartingSlash)
    End Function

    <Extension()>
    Public Function TryReadAllBytes(uri As Uri) As Byte()
        Return CoreModule.Try(Of Byte())(Function() uri.ReadAllBytes, Nothing)
    End Function

    <Extension()>
    Public Function ReadAllBytes(uri As Uri) As Byte()
        ' A drive location is tried first; anything else, file addresses included, goes through
        ' DownloadBytes.
        Dim location = uri.ToLocation
        If location IsNot Nothing Then
            Return location.ReadAllBytes
        End If
        Return uri.DownloadBytes
    End Function

    <Extension()>
    Public Function ReadString(uri As Uri) As String
        Return uri.ReadAllBytes.GetString
    End Function

    <Extension()>
    Public Function DownloadInTempDirectory(uri As Uri) As FileInfo
        ' LocalFile creates the directory before the bytes are fetched, so the write can follow at
        ' once.
        Dim file As FileInfo = uri.LocalFile
        Dim bytes As Byte() = uri.ReadAllBytes
        file.WriteBytes(bytes)
        Return file
    End Function

    <Extension>
    Public Function LocalFile(uri As Uri) As FileInfo
        Dim r = SydadexDirectories.TempDirectory.CombineDirectory(uri.Host).Combine(uri.LocalPath.TrimStartingSlash)
        r.Directory.CreateIfNotExists
        Return r
    End Function

    <Extension>
    Function ContainsParameter(uri As Uri, key As String) As Boolean
        Return QueryParametersDictionary(uri).ContainsKey(key)
    End Function
    <Extension>
    Public Function GetParameter(uri As Uri, key As String) As String
        Dim query As Dictionary(Of String, String) = uri.QueryParametersDictionary
        Return query.GetIfExists(key)
    End Function


    <Extension()>
    Public Function QueryParametersDictionary(uri As Uri) As Dictionary(Of String, String)
        ' Each name is taken once, with the single value QueryString kept for it.
        Dim r As New Dictionary(Of String, String)
        Dim query As NameValueCollection = uri.QueryString
        For Each k As String In query
            If r.ContainsKey(k) = False Then
                r.Add(k, query(k))
            End If
        Next
        Return r
    End Function

    <Extension()>
    Function QueryString(uri As Uri) As NameValueCollection
        Dim r As New NameValueCollection
        ' "&amp;" is unescaped so links copied from HTML parse into separate parameters.
        For Each kvp As KeyValuePair(Of String, StringValues) In QueryHelpers.ParseQuery(uri.GetQueryPart.Replace("&amp;", "&"))
            ' ParseQuery groups a repeated name; only its first value is kept and a missing value
            ' becomes "": "?a=1&a=2&b" gives a=1 and b="".
            r.Add(kvp.Key, kvp.Value.FirstOrDefault.EmptyIfNull)
        Next
        Return r
    End Function


    <Extension()>
    Public Function Accesible(uri As Uri) As Boolean
        ' Only status 200 counts: an unreachable address gives Nothing, whose default 0 is not OK,
        ' and a 204 also gives False.
        Return uri.TryStatusCode.GetValueOrDefault = Net.HttpStatusCode.OK
    End Function

    <Extension()>
    Public Function DistinctUris(uris As IEnumerable(Of Uri)) As IEnumerable(Of Uri)
        ' Addresses are compared by exact text, so two that differ only in case or a trailing "/"
        ' both stay; the result is a materialized list.
        Return (From u In uris Let path = u.ToString Select path Distinct Select path.ToUri).ToList
    End Function

    <Extension()>
    Public Function IsAbsolute(uri As Uri) As Boolean
        ' A protocol-relative "//host/a" counts as absolute even though Uri.IsAbsoluteUri is False
        ' for it.
        Return uri.IsAbsoluteUri OrElse uri.ToString.StartsWith("//")
    End Function

    <Extension>
    Public Function ReadSydadexXml(Of T)(uri As Uri) As T
        Try
            ' DownloadString(0) is the timeout overload with the usual wait; the YAML header is
            ' removed before the XML is parsed, and any failure is wrapped with the address in the
            ' message.
            Return uri.DownloadString(0).RemoveYamlHeader.ToSydadexXml(Nothing).CreateInstance(Of T)(Nothing)
        Catch ex As Exception
            Throw New SydadexException(String.Format(Literals.ErrorReadingParameter, uri.ToString), ex, False)
        End Try
    End Function

    <Extension>
    Friend Function CmlComponentGroup(uri As Uri) As CmlComponentGroup
        Dim sUri As String = uri.ToString
        ' The component group is read once per address text and later calls reuse it.
        Return DicComponents.GetOrAdd(sUri, Function() uri.ReadSydadexXml(Of CmlComponentGroup))
    End Function

    <Extension>
    Public Function FullHost(uri As Uri) As String
        If uri.IsDefaultPort Then Return uri.Host
        Return uri.HostAndPort
    End Function
    <Extension>
    Public Function HostAndPort(uri As Uri) As String
        Return $"{uri.Host}:{uri.Port}"
    End Function

    <Extension>
    Public Function SydadexServerDeUri(uri As Uri) As SydadexServerAnalysisInfo
        Return SydadexServerDeUri(uri, False)
    End Function

    Private ReadOnly SydadexServers As New ConcurrentDictionary(Of String, SydadexServerAnalysisInfo)
    <Extension()>
    Public Function SydadexServerDeUri(uri As Uri, forceUpdate As Boolean) As SydadexServerAnalysisInfo
        If uri Is Nothing Then Throw New SydadexException(Literals.ServerUrlNotSpecified)
        Dim key = uri.ToString
        key = If(key.EndsWith("/info"), key.Substring(0, key.Length - 5), key)
        key = key.TrimEnd("/"c) + "/info"
        ' The cache is skipped only when forceUpdate is True; a Nothing answer is not stored, and
        ' CheckSupportedVersion runs before storing, so an exception there leaves the cache
        ' unchanged.
        If forceUpdate = False AndAlso SydadexServers.ContainsKey(key) Then
            Return SydadexServers(key)
        End If
        Dim info = SydadexDeserialize(Of SydadexServerAnalysisInfo)(key.ToUri)
        If info IsNot Nothing Then
            EntryAssembly.CheckSupportedVersion(info.SydadexAnalysisMinimumSupportedVersion)
            SydadexServers(key) = info
        End If
        Return info
    End Function

    <Extension()>
    Function DownloadSizeInMb(uri As Uri) As Integer
        ' The byte count is divided by 1048576 and CInt rounds to nearest with halves to even:
        ' 3670016 bytes (3.5) gives 4 and 2621440 bytes (2.5) gives 2.
        Return CInt(uri.DownloadSize / (1024 * 1024))
    End Function

    <Extension>
    Public Function IsWellFormedAbsoluteUri(uri As Uri) As Boolean
        ' Nothing gives False; the original string must be well formed as well as absolute.
        Return uri IsNot Nothing AndAlso uri.IsWellFormedOriginalString AndAlso uri.IsAbsoluteUri
    End Function

    <Extension>
    Public Function RootUri(url As Uri) As Uri
        ' The port is always written, even when it is the scheme's default.
        Return $"{url.Scheme}://{url.Host}:{url.Port}".ToUri
    End Function

    <Extension> Function CustomProtocol(uri As Uri) As CustomProtocols?
        ' The scheme is lower-cased and matched against the enumeration names; any other scheme
        ' gives Nothing.
        Select Case uri.Scheme.ToLower
            Case CustomProtocols.github.ToString
                Return CustomProtocols.github
            Case CustomProtocols.s3.ToString
                Return CustomProtocols.s3
            Case Else
                Return Nothing
        End Select
    End Function

    <Extension>
    Public Function ToFileLocation(uri As Uri) As IReadableFileLocation
        ' An address without a custom protocol is read through UriLocation; one with a custom
        ' protocol is read by the concrete type ConcreteTypeWithMark finds for the interface and
        ' protocol, built from the address text.
        Dim protocol As CustomProtocols? = uri.CustomProtocol
        If protocol Is Nothing Then
            Return uri.ToUriLocation
        End If
        Return Create(ConcreteTypeWithMark(GetType(IReadableFileLocation), protocol.Value), uri.ToString)
    End Function

    <Extension()>
    Public Function Redirection302(uri As Uri) As Uri
        ' Auto-redirect is off so a 302 reaches this code; its Location header is returned,
        ' another success gives Nothing, and any other status, a 301 included, throws
        ' SydadexWebException.
        Dim client = ClientFor(uri, False)
        Dim resp = client.GetAsync(uri).Result
        client.Dispose()
        If resp.StatusCode = Net.HttpStatusCode.Found Then
            Return resp.Headers.Location
        ElseIf resp.IsSuccessStatusCode Then
            Return Nothing
        Else
            Throw resp.Exception
        End If
    End Function

    <Extension()>
    Public Sub DownloadTo(uri As Uri, file As FileInfo, Optional progress As DownloadProgress = Nothing)
        ' The whole body is held in memory before the file is written; the message is logged only
        ' when progress is given.
        file.WriteAllBytes(uri.DownloadBytes(progress))
        If progress IsNot Nothing Then
            progress.WriteLog(String.Format(Literals.DownloadedParameter, file.FullName))
        End If
    End Sub

    <Extension()>
    Public Sub DownloadTo(uri As Uri, file As FileInfo, msTimeout As Integer)
        file.WriteAllBytes(uri.DownloadBytes(msTimeout))
    End Sub

    <Extension()>
    Public Function JsonSydadexDeserialize(Of T)(url As Uri) As T
        Return url.DownloadString(0).JsonSydadexDeserialize(Of T)()
    End Function

    <Extension()>
    Public Function DownloadJson(Of T)(url As Uri, Optional authHeader As String = Nothing) As T
        Return url.HttpGet(authHeader).JsonDeserialize(Of T)()
    End Function

    <Extension()>
    Public Function TryDownloadJson(Of T)(url As Uri, Optional authHeader As String = Nothing) As T
        Return CoreModule.Try(Of T)(Function() url.DownloadString(authHeader).JsonDeserialize(Of T)(), Nothing)
    End Function

    <Extension()>
    Public Function JsonPost(Of T)(uri As Uri, content As T) As String

        ' The value is serialized with JsonSydadexSerialize and posted as JSON content; the answer
        ' comes back as text.
        Return uri.HttpPost(JsonSydadexSerialize(content), MimeType.json, Nothing)

    End Function

    <Extension()>
    Public Function ToHttpContext(uri As Uri, agent As String, method As HttpMethod) As HttpContext
        ' Builds a request without sending it: protocol, method and user agent are always set; an
        ' absolute address also fills host with port, scheme, path and query, while a relative one
        ' only sets the path.
        Dim httpContext = New DefaultHttpContext()
        Dim request = httpContext.Request
        request.Headers.SetUserAgent(agent)
        request.Protocol = "HTTP/2.0"
        request.Method = method.ToString
        If uri.IsAbsoluteUri Then
            request.Host = New Microsoft.AspNetCore.Http.HostString(uri.HostAndPort)
            request.Scheme = uri.Scheme
            request.Path = uri.AbsolutePath
            If uri.Query.IsNull = False Then
                request.QueryString = New Microsoft.AspNetCore.Http.QueryString(uri.Query)
                Return httpContext
            End If
        Else
            ' A request path starts with "/", so a page name such as "a.html" becomes "/a.html".
            request.Path = If(uri.ToString.StartsWith("/"), uri.ToString, "/" & uri.ToString)
        End If
        Return httpContext
    End Function

    <Extension()>
    Public Function PostFormUrlEncoded(Of T)(uri As Uri, dic As Dictionary(Of String, String)) As T
        ' Blocks the calling thread on the asynchronous version.
        Return uri.PostFormUrlEncodedAsync(Of T)(dic).Result
    End Function

    <Extension()>
    Public Function PostGhaphQL(uri As Uri, token As String, query As String, Optional variables As String = Nothing) As JsonElement
        ' Headers are added through the private Add, which turns the enumeration name into a
        ' header name; variables go into the body only when given.
        Dim client = ClientFor(uri)
        client.DefaultRequestHeaders.Add(Net.HttpRequestHeader.UserAgent, "Sydadex")
        client.DefaultRequestHeaders.Add(Net.HttpRequestHeader.Authorization, $"Bearer {token}".NoTranslate)
        Dim dic As New Dictionary(Of String, String) From {{"query", query}}
        If variables IsNot Nothing Then
            dic.Add("variables", variables)
        End If
        Dim content As StringContent = JsonSerialize(dic).ToStringContent(MimeType.applicationJson, Nothing)

        Dim resp = client.PostAsync(uri.ToString, content).Result
        client.Dispose()
        ' An error status throws SydadexWebException carrying the response body.
        If resp.IsSuccessStatusCode Then
            Return resp.StringContent.ToJsonElement
        Else
            Throw resp.Exception
        End If
    End Function

    <Extension()>
    Public Async Function PostFormUrlEncodedAsync(Of T)(uri As Uri, dic As Dictionary(Of String, String)) As Task(Of T)

        Dim client = ClientFor(uri)
        ' The body is deserialized whatever the status; the client is disposed only after the body
        ' has been read.
        Dim req = New HttpRequestMessage(HttpMethod.Post, uri.ToString) With {.Content = New FormUrlEncodedContent(dic)}
        Dim resp As HttpResponseMessage = Await client.SendAsync(req).ConfigureAwait(False)
        Dim sRecordings As String = Await resp.Content.ReadAsStringAsync().ConfigureAwait(False)
        client.Dispose()
        Return sRecordings.JsonDeserialize(Of T)
    End Function

    <Extension>
    Public Async Function PostAsync(uri As Uri, Optional content As HttpContent = Nothing) As Task(Of HttpResponseMessage)
        Using client = ClientFor(uri)
            ' Without content an empty string body is posted.
            Return Await client.PostAsync(uri, content.IfIsNull(New StringContent(String.Empty)))
        End Using
    End Function

    <Extension>
    Public Async Function GetAsync(uri As Uri) As Task(Of HttpResponseMessage)
        ' The call is awaited inside Using, so the client stays alive until the response arrives.
        Using client = ClientFor(uri)
            Return Await client.GetAsync(uri)
        End Using
    End Function

#Region "HTTP"

    ''' <summary>
    ''' The client for the address: one that goes through the proxy of the settings (the
    ''' WebRequest.DefaultWebProxy NetworkProxy.ConfigureProxy sets, which HttpClient does not
    ''' read by itself) and sends the credentials the configuration has for its host
    ''' (Globals.CredentialsProvider).
    ''' </summary>
    Private Function ClientFor(uri As Uri, Optional allowAutoRedirect As Boolean = True) As HttpClient
        ' Each call gets a new handler and client; the caller disposes the client, and
        ' disposeHandler makes that dispose the handler too.
        Dim credential = Globals.CredentialsFor(uri)
        Dim proxy = Net.WebRequest.DefaultWebProxy
        Dim handler As New HttpClientHandler With {.Credentials = credential, .PreAuthenticate = True, .Proxy = proxy, .UseProxy = proxy IsNot Nothing}
        handler.AllowAutoRedirect = allowAutoRedirect
        Return New HttpClient(handler, disposeHandler:=True)
    End Function

    Private Function Send(uri As Uri, method As HttpMethod, content As HttpContent, authHeader As String, msTimeout As Integer) As HttpResponseMessage
        ' ResponseContentRead buffers the body before SendAsync returns, so callers can still read
        ' the content after this Using has disposed request and client; the response itself is
        ' left for the caller to dispose.
        Using request As New HttpRequestMessage(method, uri), client = ClientFor(uri)
            request.Content = content
            If Not String.IsNullOrEmpty(authHeader) Then request.Headers.TryAddWithoutValidation("Authorization", authHeader)
            ' msTimeout 0 creates a source that never cancels, leaving only the client's own
            ' timeout; 5000 cancels after five seconds with TaskCanceledException.
            Using cts = If(msTimeout > 0, New Threading.CancellationTokenSource(msTimeout), New Threading.CancellationTokenSource())
                Return client.SendAsync(request, HttpCompletionOption.ResponseContentRead, cts.Token).GetAwaiter().GetResult()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The text of the answer; an error status throws SydadexWebException.
    ''' </summary>
    Private Function SendForText(uri As Uri, method As HttpMethod, content As HttpContent, authHeader As String, msTimeout As Integer) As String
        Dim response = Send(uri, method, content, authHeader, msTimeout)
        ' The body is read before the status check so the exception carries the server's text.
        Dim text = response.Content.ReadAsStringAsync().GetAwaiter().GetResult()
        If Not response.IsSuccessStatusCode Then Throw New SydadexWebException(response, text)
        Return text
    End Function

    <Extension()>
    Public Function HttpGet(uri As Uri, Optional authHeader As String = Nothing) As String
        Return SendForText(uri, HttpMethod.Get, Nothing, authHeader, 0)
    End Function

    ''' <summary>
    ''' The answer itself, whatever its status.
    ''' </summary>
    <Extension()>
    Public Function HttpGetResponse(uri As Uri, Optional authHeader As String = Nothing) As HttpResponseMessage
        Return Send(uri, HttpMethod.Get, Nothing, authHeader, 0)
    End Function

    <Extension()>
    Public Function DownloadString(uri As Uri, authHeader As String) As String
        Return uri.HttpGet(authHeader)
    End Function

    ''' <summary>
    ''' The text at the address, waiting at most the milliseconds given (0: the usual wait).
    ''' </summary>
    <Extension()>
    Public Function DownloadString(uri As Uri, msTimeout As Integer) As String
        Return SendForText(uri, HttpMethod.Get, Nothing, Nothing, msTimeout)
    End Function

    <Extension()>
    Public Function HttpPost(uri As Uri, content As HttpContent, Optional authHeader As String = Nothing) As String
        Return SendForText(uri, HttpMethod.Post, content, authHeader, 0)
    End Function

    ''' <summary>
    ''' Posts the text (JSON unless another type is given) and gives the text of the answer.
    ''' </summary>
    <Extension()>
    Public Function HttpPost(uri As Uri, text As String, Optional contentType As MimeType = MimeType.json, Optional authHeader As String = Nothing) As String
        Return uri.HttpPost(text.ToStringContent(contentType), authHeader)
    End Function

    <Extension()>
    Public Function HttpPut(uri As Uri, text As String, contentType As MimeType, Optional authHeader As String = Nothing) As String
        Return SendForText(uri, HttpMethod.Put, text.ToStringContent(contentType), authHeader, 0)
    End Function

    <Extension()>
    Public Function HttpDelete(uri As Uri, Optional authHeader As String = Nothing) As String
        Return SendForText(uri, HttpMethod.Delete, Nothing, authHeader, 0)
    End Function

    ''' <summary>
    ''' The status the address answers with, or Nothing when it cannot be reached.
    ''' </summary>
    <Extension()>
    Public Function TryStatusCode(uri As Uri) As Net.HttpStatusCode?
        Try
            ' HEAD fetches no body; only the three exception types in the filter give Nothing, and
            ' any other exception propagates.
            Using response = Send(uri, HttpMethod.Head, Nothing, Nothing, 0)
                Return response.StatusCode
            End Using
        Catch ex As Exception When TypeOf ex Is HttpRequestException OrElse TypeOf ex Is TaskCanceledException OrElse TypeOf ex Is InvalidOperationException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The size in bytes the address announces for its content (0 when it does not say).
    ''' </summary>
    <Extension()>
    Public Function DownloadSize(uri As Uri) As Long
        Using response = Send(uri, HttpMethod.Head, Nothing, Nothing, 0)
            If Not response.IsSuccessStatusCode Then Throw New SydadexWebException(response, Nothing)
            ' A non-success status throws without a body; a missing Content-Length gives 0.
            Return If(response.Content.Headers.ContentLength, 0L)
        End Using
    End Function

    ''' <summary>
    ''' The bytes at the address, read in parts so that the progress (when given) follows them and
    ''' can stop the download.
    ''' </summary>
    <Extension()>
    Public Function DownloadBytes(uri As Uri, Optional progress As DownloadProgress = Nothing) As Byte()
        Return DownloadBytesOf(uri, Nothing, progress, 0)
    End Function

    <Extension()>
    Public Function DownloadBytes(uri As Uri, msTimeout As Integer) As Byte()
        Return DownloadBytesOf(uri, Nothing, Nothing, msTimeout)
    End Function

    <Extension()>
    Public Function DownloadBytes(uri As Uri, authHeader As String, progress As DownloadProgress) As Byte()
        Return DownloadBytesOf(uri, authHeader, progress, 0)
    End Function

    Private Function DownloadBytesOf(uri As Uri, authHeader As String, progress As DownloadProgress, msTimeout As Integer) As Byte()
        ' A file: address is read from disk directly, with no HTTP and no progress reports.
        If uri.IsFile Then Return File.ReadAllBytes(uri.LocalPath)
        Using request As New HttpRequestMessage(HttpMethod.Get, uri), client = ClientFor(uri)
            If Not String.IsNullOrEmpty(authHeader) Then request.Headers.TryAddWithoutValidation("Authorization", authHeader)
            Try
                Using cts = If(msTimeout > 0, New Threading.CancellationTokenSource(msTimeout), New Threading.CancellationTokenSource())
                    ' ResponseHeadersRead returns once the headers arrive, so the body is streamed
                    ' in chunks rather than buffered whole.
                    Using response = client.SendAsync(request, HttpCompletionOption.ResponseHeadersRead, cts.Token).GetAwaiter().GetResult()
                        If Not response.IsSuccessStatusCode Then Throw New SydadexWebException(response, response.Content.ReadAsStringAsync().GetAwaiter().GetResult())
                        ' total is 0 when the server sends no length; each chunk reports the bytes
                        ' read so far together with that total.
                        Dim total = If(response.Content.Headers.ContentLength, 0L)
                        Using source = response.Content.ReadAsStream(cts.Token), target As New MemoryStream
                            ' The upper bound 81919 gives an 81920-byte buffer.
                            Dim buffer(81919) As Byte
                            Dim read = source.Read(buffer, 0, buffer.Length)
                            While read > 0
                                target.Write(buffer, 0, read)
                                progress?.Report(target.Length, total)
                                read = source.Read(buffer, 0, buffer.Length)
                            End While
                            Return target.ToArray()
                        End Using
                    End Using
                End Using
            Catch ex As Exception When TypeOf ex Is HttpRequestException OrElse TypeOf ex Is IOException OrElse TypeOf ex Is TaskCanceledException
                Throw New DownloadingException(uri, ex)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Downloads the file of the address into the directory, unless a file of its name is there
    ''' already; gives that file.
    ''' </summary>
    <Extension()>
    Public Function DownloadIfNotExistsTo(uri As Uri, directory As DirectoryInfo, progress As DownloadProgress) As FileInfo
        ' The name comes from the last segment; an existing file is returned without looking at
        ' its content.
        Dim file = directory.Combine(uri.GetFilename())
        If file.ExistsNow() Then Return file
        uri.DownloadTo(file, progress)
        Return file
    End Function

    ''' <summary>
    ''' The address as a String, a file location or another type the address converts to.
    ''' </summary>
    <Extension()>
    Public Function ConvertTo(Of T)(uri As Uri) As T
        ' The checks run in order: String gets the address text (Nothing for Nothing), readable
        ' locations go through ToFileLocation when the address is not Nothing, and any other type
        ' is built by CreateFrom.
        If GetType(T) Is GetType(String) Then Return CType(CObj(uri?.ToString()), T)
        If GetType(IReadableFileLocation).IsAssignableFrom(GetType(T)) AndAlso uri IsNot Nothing Then Return CType(uri.ToFileLocation(), T)
        Return CType(GetType(T).CreateFrom(uri), T)
    End Function

#End Region

    ''' <summary>
    ''' The error an answer with an error status stands for.
    ''' </summary>
    <Extension()>
    Private Function Exception(response As HttpResponseMessage) As SydadexWebException
        ' Content? lets a response without content build the error with no body.
        Return New SydadexWebException(response, response.Content?.ReadAsStringAsync().GetAwaiter().GetResult())
    End Function

    ''' <summary>
    ''' Adds a standard header by its enumeration name (UserAgent is "User-Agent").
    ''' </summary>
    <Extension()>
    Private Sub Add(headers As Headers.HttpRequestHeaders, header As Net.HttpRequestHeader, value As String)
        ' The pattern inserts "-" at every lower-to-upper case change, so "ContentType" becomes
        ' "Content-Type" and "Authorization" stays unchanged.
        headers.TryAddWithoutValidation(Text.RegularExpressions.Regex.Replace(header.ToString(), "(?<=[a-z])(?=[A-Z])", "-"), value)
    End Sub

End Module

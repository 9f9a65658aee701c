' Stand-in for the GitHub REST API: the local server (users, repositories, issues, gists, contents and git data endpoints that 003_DralaZa calls).
Imports System.Text
Imports System.Text.Json
Imports System.Text.Json.Nodes
Imports System.Text.RegularExpressions
Imports Microsoft.AspNetCore.Builder
Imports Microsoft.AspNetCore.Http

''' <summary>
''' Serves the GitHub API at the address given as first argument (default http://127.0.0.1:5080),
''' also under /api/v3 as GitHub Enterprise (where Octokit sends requests for a base address
''' other than api.github.com). Arguments TOKEN=LOGIN declare the valid tokens; with none, every
''' token is valid for the login "sydadex". Repositories are created on first use.
''' </summary>
Public Module Program

    Private ReadOnly Tokens As New Dictionary(Of String, String)
    Private ReadOnly Repositories As New Dictionary(Of String, GitRepository)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Gists As New Dictionary(Of String, Dictionary(Of String, Object))
    Private ReadOnly Gate As New Object
    Private BaseUrl As String
    Private ReadOnly Routes As New List(Of (Method As String, Pattern As Regex, Handler As Func(Of HttpContext, Match, JsonNode, Reply)))

    Public Class Reply
        Public Property Status As Integer
        Public Property Body As Object
        Public Sub New(status As Integer, body As Object)
            Me.Status = status
            Me.Body = body
        End Sub
    End Class

    Public Sub Main(args As String())
        BaseUrl = If(args.FirstOrDefault(Function(a) a.StartsWith("http")), "http://127.0.0.1:5080").TrimEnd("/"c)
        For Each a In args.Where(Function(x) x.Contains("="c))
            Tokens(a.Split("="c)(0)) = a.Split("="c)(1)
        Next
        DefineRoutes()
        Dim builder = WebApplication.CreateBuilder()
        Dim app = builder.Build()
        app.Urls.Add(BaseUrl)
        app.Run(AddressOf Handle)
        app.Run()
    End Sub

    Private Sub Route(method As String, pattern As String, handler As Func(Of HttpContext, Match, JsonNode, Reply))
        Routes.Add((method, New Regex("^" & pattern & "$"), handler))
    End Sub

    Private Async Function Handle(context As HttpContext) As Task
        Dim path = context.Request.Path.Value
        If path.StartsWith("/api/v3", StringComparison.OrdinalIgnoreCase) Then path = path.Substring(7)
        Dim body As JsonNode = Nothing
        If context.Request.ContentLength.GetValueOrDefault > 0 OrElse context.Request.Headers.ContainsKey("Transfer-Encoding") Then
            Using reader As New IO.StreamReader(context.Request.Body, Encoding.UTF8)
                Dim text = Await reader.ReadToEndAsync
                If text.Length > 0 Then body = JsonNode.Parse(text)
            End Using
        End If
        Dim reply As Reply = Nothing
        For Each r In Routes
            Dim m = r.Pattern.Match(path)
            If m.Success AndAlso r.Method = context.Request.Method Then
                SyncLock Gate
                    reply = r.Handler(context, m, body)
                End SyncLock
                Exit For
            End If
        Next
        If reply Is Nothing Then reply = NotFound()
        context.Response.StatusCode = reply.Status
        If reply.Body IsNot Nothing Then
            context.Response.ContentType = "application/json; charset=utf-8"
            Await context.Response.WriteAsync(JsonSerializer.Serialize(reply.Body))
        End If
    End Function

    Private Function NotFound() As Reply
        Return New Reply(404, New Dictionary(Of String, Object) From {{"message", "Not Found"}, {"documentation_url", "https://docs.github.com/rest"}})
    End Function

    Private Function Fail(status As Integer, message As String) As Reply
        Return New Reply(status, New Dictionary(Of String, Object) From {{"message", message}})
    End Function

    ''' <summary>
    ''' The login of the request's token ("token X" or "Bearer X", or basic authentication with the
    ''' token as user), Nothing when it has none or an unknown one.
    ''' </summary>
    Private Function Login(context As HttpContext) As String
        Dim header = context.Request.Headers.Authorization.ToString
        If String.IsNullOrEmpty(header) Then Return Nothing
        Dim parts = header.Split(" "c, 2)
        If parts.Length < 2 Then Return Nothing
        Dim token = parts(1)
        If parts(0).Equals("Basic", StringComparison.OrdinalIgnoreCase) Then token = Encoding.UTF8.GetString(Convert.FromBase64String(token)).Split(":"c)(0)
        If Tokens.Count = 0 Then Return "sydadex"
        Return If(Tokens.ContainsKey(token), Tokens(token), Nothing)
    End Function

    Private Function Repo(owner As String, name As String) As GitRepository
        Dim key = $"{owner}/{name}"
        ' Every owner and name answers as an existing repository, where GitHub gives 404 for one
        ' that does not exist or is not visible to the token.
        If Not Repositories.ContainsKey(key) Then Repositories(key) = New GitRepository With {.Id = Repositories.Count + 1, .Owner = owner, .Name = name}
        Return Repositories(key)
    End Function

    Private Function RepoById(id As Integer) As GitRepository
        Return Repositories.Values.FirstOrDefault(Function(r) r.Id = id)
    End Function

    Private Function User(loginName As String) As Dictionary(Of String, Object)
        ' The id comes from String.GetHashCode, which .NET randomizes per process, so a login's id
        ' changes from run to run and two logins can share one, unlike GitHub's fixed user ids.
        Return New Dictionary(Of String, Object) From {{"login", loginName}, {"id", Math.Abs(loginName.GetHashCode Mod 100000)}, {"type", "User"}, {"html_url", $"{BaseUrl}/{loginName}"}}
    End Function

    Private Function RepoJson(r As GitRepository) As Dictionary(Of String, Object)
        ' default_branch is always main, and so is the branch that the content routes read and
        ' write when none is given; GitHub reports and uses each repository's own default branch.
        Return New Dictionary(Of String, Object) From {{"id", r.Id}, {"name", r.Name}, {"full_name", $"{r.Owner}/{r.Name}"}, {"owner", User(r.Owner)},
            {"default_branch", "main"}, {"html_url", $"{BaseUrl}/{r.Owner}/{r.Name}"}, {"url", $"{BaseUrl}/repos/{r.Owner}/{r.Name}"}}
    End Function

    Private Function Text(node As JsonNode, name As String) As String
        Return node?(name)?.GetValue(Of String)()
    End Function

    Private Function Names(node As JsonNode, name As String) As List(Of String)
        Dim arr = TryCast(node?(name), JsonArray)
        If arr Is Nothing Then Return New List(Of String)
        Return arr.Select(Function(n) n.GetValue(Of String)()).ToList
    End Function

    Private Sub DefineRoutes()
        Route("GET", "/user", Function(c, m, b)
                                  Dim name = Login(c)
                                  If name Is Nothing Then Return Fail(401, "Bad credentials")
                                  Return New Reply(200, User(name))
                              End Function)
        Route("GET", "/user/repos", Function(c, m, b)
                                        Dim name = Login(c)
                                        If name Is Nothing Then Return Fail(401, "Bad credentials")
                                        Return New Reply(200, Repositories.Values.Where(Function(r) r.Owner = name).Select(AddressOf RepoJson).ToList)
                                    End Function)
        Route("GET", "/repos/([^/]+)/([^/]+)", Function(c, m, b) New Reply(200, RepoJson(Repo(m.Groups(1).Value, m.Groups(2).Value))))
        DefineIssueRoutes()
        DefineGistRoutes()
        DefineContentRoutes()
        DefineGitRoutes()
    End Sub

    Private Sub DefineIssueRoutes()
        Dim issueJson = Function(r As GitRepository, i As Dictionary(Of String, Object)) As Dictionary(Of String, Object)
                            Dim d As New Dictionary(Of String, Object)(i)
                            d("html_url") = $"{BaseUrl}/{r.Owner}/{r.Name}/issues/{i("number")}"
                            d("url") = $"{BaseUrl}/repos/{r.Owner}/{r.Name}/issues/{i("number")}"
                            Return d
                        End Function
        Dim list = Function(c As HttpContext, r As GitRepository) As Reply
                       If r Is Nothing Then Return NotFound()
                       Dim q = c.Request.Query
                       Dim items As IEnumerable(Of Dictionary(Of String, Object)) = r.Issues
                       Dim state = If(q("state").ToString, "open")
                       If state <> "all" AndAlso state <> "" Then items = items.Where(Function(i) CStr(i("state")) = state)
                       ' With no sort, or any value but created, issues are ordered by updated_at,
                       ' while GitHub sorts by created_at by default.
                       Dim sortKey = If(q("sort").ToString = "created", "created_at", "updated_at")
                       items = If(q("direction").ToString = "asc", items.OrderBy(Function(i) CStr(i(sortKey))).ThenBy(Function(i) CInt(i("number"))),
                                                                   items.OrderByDescending(Function(i) CStr(i(sortKey))).ThenByDescending(Function(i) CInt(i("number"))))
                       ' per_page defaults to 100 with no upper limit and page is ignored, so all
                       ' results come on one page with no Link header; GitHub defaults to 30, caps
                       ' at 100 and pages.
                       Dim perPage = If(Integer.TryParse(q("per_page").ToString, Nothing), Integer.Parse(q("per_page").ToString), 100)
                       Return New Reply(200, items.Take(perPage).Select(Function(i) issueJson(r, i)).ToList)
                   End Function
        Route("GET", "/repos/([^/]+)/([^/]+)/issues", Function(c, m, b) list(c, Repo(m.Groups(1).Value, m.Groups(2).Value)))
        Route("GET", "/repositories/(\d+)/issues", Function(c, m, b) list(c, RepoById(CInt(m.Groups(1).Value))))
        Route("GET", "/repositories/(\d+)/issues/(\d+)", Function(c, m, b)
                                                             Dim r = RepoById(CInt(m.Groups(1).Value))
                                                             Dim i = r?.Issues.FirstOrDefault(Function(x) CInt(x("number")) = CInt(m.Groups(2).Value))
                                                             If i Is Nothing Then Return NotFound()
                                                             Return New Reply(200, issueJson(r, i))
                                                         End Function)
        Route("POST", "/repos/([^/]+)/([^/]+)/issues", Function(c, m, b)
                                                           Dim name = Login(c)
                                                           If name Is Nothing Then Return Fail(401, "Bad credentials")
                                                           If String.IsNullOrEmpty(Text(b, "title")) Then Return Fail(422, "Validation Failed")
                                                           Dim r = Repo(m.Groups(1).Value, m.Groups(2).Value)
                                                           ' Issue timestamps carry seven fractional digits,
                                                           ' while GitHub's, like the gists' here, stop at
                                                           ' whole seconds.
                                                           Dim now = Date.UtcNow.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ")
                                                           Dim issue As New Dictionary(Of String, Object) From {
                                                               {"id", r.Id * 100000 + r.Issues.Count + 1}, {"number", r.Issues.Count + 1}, {"title", Text(b, "title")}, {"body", Text(b, "body")},
                                                               {"state", "open"}, {"user", User(name)}, {"created_at", now}, {"updated_at", now},
                                                               {"labels", Names(b, "labels").Select(Function(l) New Dictionary(Of String, Object) From {{"name", l}}).ToList},
                                                               {"assignees", Names(b, "assignees").Select(AddressOf User).ToList}}
                                                           r.Issues.Add(issue)
                                                           Return New Reply(201, issueJson(r, issue))
                                                       End Function)
    End Sub

    Private Function GistJson(g As Dictionary(Of String, Object)) As Dictionary(Of String, Object)
        Dim d As New Dictionary(Of String, Object)(g)
        Dim files = DirectCast(g("files"), Dictionary(Of String, String))
        ' Every file's type is text/plain, where GitHub derives it from the file name; truncated
        ' and raw_url are not given.
        d("files") = files.ToDictionary(Function(f) f.Key, Function(f) CObj(New Dictionary(Of String, Object) From {{"filename", f.Key}, {"content", f.Value}, {"size", Encoding.UTF8.GetByteCount(f.Value)}, {"type", "text/plain"}}))
        d("html_url") = $"{BaseUrl}/gist/{g("id")}"
        d("url") = $"{BaseUrl}/gists/{g("id")}"
        Return d
    End Function

    Private Sub DefineGistRoutes()
        Route("POST", "/gists", Function(c, m, b)
                                    Dim name = Login(c)
                                    If name Is Nothing Then Return Fail(401, "Bad credentials")
                                    Dim files As New Dictionary(Of String, String)
                                    For Each f In b("files").AsObject
                                        files(f.Key) = Text(f.Value, "content")
                                    Next
                                    Dim id = Guid.NewGuid.ToString("N")
                                    Dim now = Date.UtcNow.ToString("yyyy-MM-ddTHH:mm:ssZ")
                                    Gists(id) = New Dictionary(Of String, Object) From {{"id", id}, {"description", Text(b, "description")},
                                        {"public", If(b("public")?.GetValue(Of Boolean), False)}, {"owner", User(name)}, {"files", files}, {"created_at", now}, {"updated_at", now}}
                                    Return New Reply(201, GistJson(Gists(id)))
                                End Function)
        Route("GET", "/gists/([0-9a-f]+)", Function(c, m, b) If(Gists.ContainsKey(m.Groups(1).Value), New Reply(200, GistJson(Gists(m.Groups(1).Value))), NotFound()))
        Route("PATCH", "/gists/([0-9a-f]+)", Function(c, m, b)
                                                 If Login(c) Is Nothing Then Return Fail(401, "Bad credentials")
                                                 If Not Gists.ContainsKey(m.Groups(1).Value) Then Return NotFound()
                                                 Dim g = Gists(m.Groups(1).Value)
                                                 If b("description") IsNot Nothing Then g("description") = Text(b, "description")
                                                 Dim files = DirectCast(g("files"), Dictionary(Of String, String))
                                                 For Each f In If(b("files")?.AsObject, New JsonObject)
                                                     If f.Value Is Nothing Then
                                                         files.Remove(f.Key)
                                                         Continue For
                                                     End If
                                                     Dim content = If(Text(f.Value, "content"), If(files.ContainsKey(f.Key), files(f.Key), ""))
                                                     files.Remove(f.Key)
                                                     files(If(Text(f.Value, "filename"), f.Key)) = content
                                                 Next
                                                 g("updated_at") = Date.UtcNow.ToString("yyyy-MM-ddTHH:mm:ssZ")
                                                 Return New Reply(200, GistJson(g))
                                             End Function)
        ' Lists every gist of that login, secret ones included, with no authentication, while
        ' GitHub lists only the user's public gists.
        Route("GET", "/users/([^/]+)/gists", Function(c, m, b) New Reply(200, Gists.Values.Where(Function(g) CStr(DirectCast(g("owner"), Dictionary(Of String, Object))("login")) = m.Groups(1).Value).Select(AddressOf GistJson).ToList))
    End Sub

    Private Function ContentJson(r As GitRepository, path As String, sha As String, isDir As Boolean, Optional withContent As Boolean = False) As Dictionary(Of String, Object)
        ' html_url always names main, whatever branch was read.
        Dim d As New Dictionary(Of String, Object) From {{"type", If(isDir, "dir", "file")}, {"name", path.Split("/"c).Last}, {"path", path}, {"sha", sha},
            {"size", If(isDir, 0, r.Blobs(sha).Length)}, {"url", $"{BaseUrl}/repos/{r.Owner}/{r.Name}/contents/{path}"}, {"html_url", $"{BaseUrl}/{r.Owner}/{r.Name}/blob/main/{path}"}}
        If withContent AndAlso Not isDir Then
            d("encoding") = "base64"
            d("content") = Convert.ToBase64String(r.Blobs(sha))
        End If
        Return d
    End Function

    Private Function CommitJson(r As GitRepository, sha As String) As Dictionary(Of String, Object)
        Dim commit = r.Commits(sha)
        ' The commit has no author, committer, verification or html_url, which GitHub includes.
        Return New Dictionary(Of String, Object) From {{"sha", sha}, {"message", commit.Message}, {"tree", New Dictionary(Of String, Object) From {{"sha", commit.TreeSha}}},
            {"parents", commit.Parents.Select(Function(p) New Dictionary(Of String, Object) From {{"sha", p}}).ToList}, {"url", $"{BaseUrl}/repos/{r.Owner}/{r.Name}/git/commits/{sha}"}}
    End Function

    Private Sub DefineContentRoutes()
        Route("GET", "/repos/([^/]+)/([^/]+)/contents/?(.*)", Function(c, m, b)
                                                                   Dim r = Repo(m.Groups(1).Value, m.Groups(2).Value)
                                                                   Dim branch = If(c.Request.Query("ref").ToString.Length > 0, c.Request.Query("ref").ToString, "main")
                                                                   Dim path = Uri.UnescapeDataString(m.Groups(3).Value).Trim("/"c)
                                                                   ' An unknown ref is made into a new branch with an
                                                                   ' empty commit, so its root lists as empty, where
                                                                   ' GitHub answers 404.
                                                                   Dim files = r.Files(branch)
                                                                   ' A file comes back as a one-element array, while
                                                                   ' GitHub returns the object itself for a file and an
                                                                   ' array only for a directory.
                                                                   If files.ContainsKey(path) Then Return New Reply(200, {ContentJson(r, path, files(path), False, True)})
                                                                   Dim prefix = If(path.Length = 0, "", path & "/")
                                                                   Dim below = files.Where(Function(f) f.Key.StartsWith(prefix, StringComparison.Ordinal)).ToList
                                                                   If below.Count = 0 AndAlso path.Length > 0 Then Return NotFound()
                                                                   Dim entries As New List(Of Dictionary(Of String, Object))
                                                                   For Each group In below.GroupBy(Function(f) f.Key.Substring(prefix.Length).Split("/"c)(0))
                                                                       Dim child = prefix & group.Key
                                                                       If files.ContainsKey(child) Then
                                                                           entries.Add(ContentJson(r, child, files(child), False))
                                                                       Else
                                                                           ' A directory's sha is a hash of its blob SHAs, not
                                                                           ' a git tree SHA as GitHub gives.
                                                                           entries.Add(ContentJson(r, child, GitRepository.Sha1Hex(Encoding.UTF8.GetBytes("dir " & String.Join(",", group.Select(Function(f) f.Value)))), True))
                                                                       End If
                                                                   Next
                                                                   Return New Reply(200, entries)
                                                               End Function)
        Route("PUT", "/repos/([^/]+)/([^/]+)/contents/(.+)", Function(c, m, b)
                                                                 If Login(c) Is Nothing Then Return Fail(401, "Bad credentials")
                                                                 Dim r = Repo(m.Groups(1).Value, m.Groups(2).Value)
                                                                 Dim branch = If(Text(b, "branch"), "main")
                                                                 Dim path = Uri.UnescapeDataString(m.Groups(3).Value).Trim("/"c)
                                                                 Dim files = r.Files(branch)
                                                                 If files.ContainsKey(path) AndAlso files(path) <> Text(b, "sha") Then Return Fail(409, $"{path} does not match {Text(b, "sha")}")
                                                                 Dim blob = r.AddBlob(Convert.FromBase64String(Text(b, "content")))
                                                                 Dim commit = r.CommitChange(branch, Text(b, "message"), Sub(f) f(path) = blob)
                                                                 Return New Reply(If(files.ContainsKey(path), 200, 201), New Dictionary(Of String, Object) From {{"content", ContentJson(r, path, blob, False)}, {"commit", CommitJson(r, commit)}})
                                                             End Function)
        Route("DELETE", "/repos/([^/]+)/([^/]+)/contents/(.+)", Function(c, m, b)
                                                                    If Login(c) Is Nothing Then Return Fail(401, "Bad credentials")
                                                                    Dim r = Repo(m.Groups(1).Value, m.Groups(2).Value)
                                                                    Dim branch = If(Text(b, "branch"), "main")
                                                                    Dim path = Uri.UnescapeDataString(m.Groups(3).Value).Trim("/"c)
                                                                    Dim files = r.Files(branch)
                                                                    If Not files.ContainsKey(path) Then Return NotFound()
                                                                    If files(path) <> Text(b, "sha") Then Return Fail(409, $"{path} does not match {Text(b, "sha")}")
                                                                    Dim commit = r.CommitChange(branch, Text(b, "message"), Sub(f) f.Remove(path))
                                                                    Return New Reply(200, New Dictionary(Of String, Object) From {{"content", Nothing}, {"commit", CommitJson(r, commit)}})
                                                                End Function)
    End Sub

    Private Sub DefineGitRoutes()
        Const repoPath = "/repos/([^/]+)/([^/]+)/git"
        Route("POST", repoPath & "/blobs", Function(c, m, b)
                                                If Login(c) Is Nothing Then Return Fail(401, "Bad credentials")
                                                Dim r = Repo(m.Groups(1).Value, m.Groups(2).Value)
                                                Dim content = Text(b, "content")
                                                Dim bytes = If(Text(b, "encoding") = "base64", Convert.FromBase64String(content), Encoding.UTF8.GetBytes(content))
                                                Dim sha = r.AddBlob(bytes)
                                                Return New Reply(201, New Dictionary(Of String, Object) From {{"sha", sha}, {"url", $"{BaseUrl}/repos/{r.Owner}/{r.Name}/git/blobs/{sha}"}})
                                            End Function)
        Route("GET", repoPath & "/blobs/([0-9a-f]+)", Function(c, m, b)
                                                          Dim r = Repo(m.Groups(1).Value, m.Groups(2).Value)
                                                          If Not r.Blobs.ContainsKey(m.Groups(3).Value) Then Return NotFound()
                                                          Dim bytes = r.Blobs(m.Groups(3).Value)
                                                          ' GitHub breaks the Base64 text into lines of 60 characters.
                                                          Dim base64 = Convert.ToBase64String(bytes)
                                                          Dim lines = Enumerable.Range(0, (base64.Length + 59) \ 60).Select(Function(i) base64.Substring(i * 60, Math.Min(60, base64.Length - i * 60)))
                                                          Return New Reply(200, New Dictionary(Of String, Object) From {{"sha", m.Groups(3).Value}, {"size", bytes.Length}, {"encoding", "base64"}, {"content", String.Join(vbLf, lines) & vbLf}})
                                                      End Function)
        Dim getRef = Function(c As HttpContext, m As Match, b As JsonNode) As Reply
                         Dim r = Repo(m.Groups(1).Value, m.Groups(2).Value)
                         Dim branch = m.Groups(3).Value
                         ' Head creates a missing branch, so reading any branch answers 200 with a
                         ' fresh empty commit where GitHub gives 404.
                         Return New Reply(200, New Dictionary(Of String, Object) From {{"ref", $"refs/heads/{branch}"}, {"object", New Dictionary(Of String, Object) From {{"sha", r.Head(branch)}, {"type", "commit"}}}})
                     End Function
        Route("GET", repoPath & "/ref/heads/(.+)", getRef)
        Route("GET", repoPath & "/refs/heads/(.+)", getRef)
        Route("PATCH", repoPath & "/refs/heads/(.+)", Function(c, m, b)
                                                          If Login(c) Is Nothing Then Return Fail(401, "Bad credentials")
                                                          Dim r = Repo(m.Groups(1).Value, m.Groups(2).Value)
                                                          Dim branch = m.Groups(3).Value
                                                          Dim sha = Text(b, "sha")
                                                          If Not r.Commits.ContainsKey(sha) Then Return Fail(422, "Object does not exist")
                                                          Dim force = If(b("force")?.GetValue(Of Boolean), False)
                                                          If Not force AndAlso Not r.IsFastForward(branch, sha) Then Return Fail(422, "Update is not a fast forward")
                                                          r.Heads(branch) = sha
                                                          Return getRef(c, m, b)
                                                      End Function)
        Route("GET", repoPath & "/commits/([0-9a-f]+)", Function(c, m, b)
                                                            Dim r = Repo(m.Groups(1).Value, m.Groups(2).Value)
                                                            If Not r.Commits.ContainsKey(m.Groups(3).Value) Then Return NotFound()
                                                            Return New Reply(200, CommitJson(r, m.Groups(3).Value))
                                                        End Function)
        Route("POST", repoPath & "/trees", Function(c, m, b)
                                               If Login(c) Is Nothing Then Return Fail(401, "Bad credentials")
                                               Dim r = Repo(m.Groups(1).Value, m.Groups(2).Value)
                                               Dim baseTree = Text(b, "base_tree")
                                               ' A commit given as base stands for its tree (GitHub resolves tree-ish names).
                                               If baseTree IsNot Nothing AndAlso r.Commits.ContainsKey(baseTree) Then baseTree = r.Commits(baseTree).TreeSha
                                               Dim files = If(baseTree IsNot Nothing AndAlso r.Trees.ContainsKey(baseTree), New Dictionary(Of String, String)(r.Trees(baseTree)), New Dictionary(Of String, String))
                                               For Each item In b("tree").AsArray
                                                   Dim sha = Text(item, "sha")
                                                   ' An entry without sha removes its path, even one
                                                   ' that gives content instead. GitHub makes a blob
                                                   ' from such content and also honors each entry's
                                                   ' mode and type, which are ignored here and reported
                                                   ' as 100644 blob.
                                                   If sha Is Nothing Then files.Remove(Text(item, "path")) Else files(Text(item, "path")) = sha
                                               Next
                                               Dim treeSha = r.AddTree(files)
                                               Return New Reply(201, New Dictionary(Of String, Object) From {{"sha", treeSha}, {"truncated", False},
                                                   {"tree", files.Select(Function(f) New Dictionary(Of String, Object) From {{"path", f.Key}, {"mode", "100644"}, {"type", "blob"}, {"sha", f.Value}}).ToList}})
                                           End Function)
        Route("POST", repoPath & "/commits", Function(c, m, b)
                                                 If Login(c) Is Nothing Then Return Fail(401, "Bad credentials")
                                                 Dim r = Repo(m.Groups(1).Value, m.Groups(2).Value)
                                                 Dim tree = Text(b, "tree")
                                                 If Not r.Trees.ContainsKey(tree) Then Return Fail(422, "Tree does not exist")
                                                 Return New Reply(201, CommitJson(r, r.AddCommit(tree, Names(b, "parents"), Text(b, "message"))))
                                             End Function)
    End Sub

End Module

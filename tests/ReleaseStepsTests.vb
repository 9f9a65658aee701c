Imports System.IO
Imports Microsoft.AspNetCore.Http
Imports DralaZa
Imports ValmeZo
Imports Sydadex.Sql
Imports Git = LibGit2Sharp

''' <summary>
''' Release jobs tried as their user runs them: the response buffering middleware in a request, and
''' the npm build job read from its SDL.
''' </summary>
Public Class ReleaseStepsTests

    <Fact>
    Public Sub BufferingMiddlewareKeepsTheResponseAndSendsItOn()
        ' The response body is a MemoryStream, so the bytes that reach the client can be read
        ' back.
        Dim context As New DefaultHttpContext
        Dim client As New MemoryStream
        context.Response.Body = client
        ' The next step of the pipeline sets status 400, adds the web exception header and writes
        ' the body.
        Dim buffering As New BufferingMiddleware(Function(c)
                                                     c.Response.StatusCode = 400
                                                     c.Response.Headers.SetSydadexWebException()
                                                     Return c.Response.WriteAsync("bad request")
                                                 End Function)

        ' The middleware runs that step and still has to pass its bytes on to the client stream.
        buffering.Invoke(context).GetAwaiter.GetResult()
        Assert.Equal("bad request", Text.Encoding.UTF8.GetString(client.ToArray))
        ' The response the middleware kept is read from the context as an HttpResponseMessage
        ' carrying the original status and header.
        Dim saved = context.Get(Of Net.Http.HttpResponseMessage)()
        Assert.Equal(Net.HttpStatusCode.BadRequest, saved.StatusCode)
        Assert.True(saved.Headers.Contains("X-SydadexWebException"))
    End Sub

End Class

Partial Public Class ReleaseJobsBuildStepsTests

    <Fact>
    Public Sub NpmBuildJobPublishesTheCleanedPageAndCommitsIt()
        ' The script writes dist/index.html and four more files, a.css, b.js, c.txt and d.txt,
        ' five in all.
        NewFile("app/build.js", "const fs = require('fs'); fs.mkdirSync('dist');" &
                "fs.writeFileSync('dist/index.html', '<!DOCTYPE html><html><head><link href=""a.css"" rel=""stylesheet""></head><body class=""x""><p>hi</p></body></html>');" &
                "for (const f of ['a.css', 'b.js', 'c.txt', 'd.txt']) fs.writeFileSync('dist/' + f, f);")
        Dim package = NewFile("app/package.json", "{ ""name"": ""site"", ""version"": ""1.4.9"", ""scripts"": { ""build"": ""node build.js"" } }")
        Dim site = Work.CreateSubdirectory("site")
        Git.Repository.Init(site.FullName)

        ' A round trip through SDL, so the job runs as it is read from its SDL text.
        Dim job = New NpmBuildAction With {.Directory = package.Directory, .Target = site}.SydadexSerialize.SydadexDeserialize(Of EngineAction)()
        Call New EngineContext().Execute(job)
        Assert.Null(job.Exception)
        ' The patch number is raised as a number, 9 to 10, giving 1.4.10 rather than 1.4.1 or
        ' 1.5.0.
        Assert.Contains("""version"": ""1.4.10""", IO.File.ReadAllText(package.FullName))
        Dim page = IO.File.ReadAllText(Path.Combine(site.FullName, "index.html"))
        Assert.DoesNotContain("[]", page) ' an empty internal subset would put browsers in quirks mode
        ' The body's class attribute has been removed.
        Assert.Contains("<body>", page)
        Using repo As New Git.Repository(site.FullName)
            ' The commit's tree holds exactly the five files the script built.
            Assert.Equal(5, repo.Head.Tip.Tree.Count)
        End Using
    End Sub

End Class

Imports System.IO
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>What the program writes for a site and a markdown text: the static copy of a site, the HTML of a markdown file.</summary>
Public Class SiteOutputProbeTests

    ''' <summary>A temporary folder holding a web directory "site" whose index page is the text given.</summary>
    Private Shared Function NewSite(index As String) As DirectoryInfo
        Dim root = Directory.CreateTempSubdirectory("sydadex-staticprobe")
        Dim site = root.CreateSubdirectory("site")
        File.WriteAllText(Path.Combine(site.FullName, "directory.config"), $"---{vbLf}IsWebDirectory=TRUE{vbLf}---{vbLf}")
        File.WriteAllText(Path.Combine(site.FullName, "index.cxml"), index)
        Return root
    End Function

    ''' <summary>A route page is written under the decoded name a static server reads for the encoded link.</summary>
    <Fact>
    Public Sub ARoutePageIsWrittenUnderItsDecodedName()
        Dim root = NewSite("<div><a href=""city/C%C3%A1diz.html"">Cádiz</a><a href=""city/Rio%20Tinto.html"">Rio Tinto</a></div>")
        Dim site = root.GetDirectories("site").Single
        File.WriteAllText(Path.Combine(site.FullName, "city.cxml"), $"---{vbLf}route='city/{{name}}.html'{vbLf}---{vbLf}<p><TEXT_NODE Text=""@name""/></p>")
        Dim output = root.CreateSubdirectory("out")
        Call New CreateStaticWebAction With {.Site = site, .OutputDirectory = output}.Invoke(New EngineContext)
        Dim pages = {"Cádiz", "Rio Tinto"}.Select(Function(n) File.ReadAllText(Path.Combine(output.FullName, "city", n & ".html"))).ToList
        root.Delete(True)
        Assert.Equal({"<p>Cádiz</p>", "<p>Rio Tinto</p>"}, pages)
    End Sub

    ''' <summary>The full check of the statistics lists an image whose address nothing answers under the broken external links.</summary>
    <Fact>
    Public Sub AnImageNothingAnswersIsABrokenExternalLink()
        Dim root = NewSite("<div><img src=""http://127.0.0.1:9/x.png""/></div>")
        Dim action As New CreateStaticWebAction With {.Site = root.GetDirectories("site").Single, .OutputDirectory = root.CreateSubdirectory("out")}
        action.Invoke(New EngineContext)
        action.ActualizarInfo(True)
        Dim info = File.ReadAllText(action.GenerationInfoFile.FullName)
        root.Delete(True)
        Assert.Matches("Broken external links \(images\)</h1>\s*<ul>\s*<li>http://127.0.0.1:9/x.png \(1\)</li>", info)
    End Sub

    ''' <summary>A table block of a markdown file (the rows of its query, as a pipe table) becomes an HTML table.</summary>
    <Fact>
    Public Sub ATableBlockOfMarkdownBecomesAnHtmlTable()
        Dim folder = Directory.CreateTempSubdirectory("sydadex-mdprobe")
        Dim engine As New EngineContext With {.Connection = New DatasourceGeneric With {.ConnectionString = $"Driver={{SQLite3}};Database={Path.Combine(folder.FullName, "md.db")}"}}
        engine.MarkdownOptions = New MarkdownOptions
        Dim output = New FileInfo(Path.Combine(folder.FullName, "notes.html"))
        engine.Execute(New NiceMarkdownTransformAction("# Cities" & vbLf & vbLf & "```table" & vbLf & "SELECT 'Cádiz' AS city, 1 AS n" & vbLf & "```" & vbLf, output))
        Dim table = XDocument.Load(output.FullName).Descendants("table").Single
        folder.Delete(True)
        Assert.Equal({"city", "n", "Cádiz", "1"}, table.Descendants.Where(Function(e) e.Name = "th" OrElse e.Name = "td").Select(Function(e) e.Value))
    End Sub

End Class

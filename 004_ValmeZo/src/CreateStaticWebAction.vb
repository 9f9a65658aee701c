' Renders a site to static files by crawling it. Invoke checks its inputs, copies the resource
' directories and starts CreateStaticDocuments, which seeds a FIFO queue with every parameterless
' route and renders pages breadth-first. CreateDocument asks the SiteRouter for each page,
' rewrites its relative links into paths relative to that page and, through EnqueueUrl, queues
' each newly found internal page. ConversionDictionary is shared by both: it maps each URL to its
' output name and also serves as the visited set, so a page is rendered once. ActualizarInfo turns
' the collected lists into GenerationInfo.html, refreshed every ten pages and at the end.
Imports System.Text
Imports Crono.Sql

<SDL("CREATE STATIC WEB")>
<CategoryAttribute("Web")>
Public Class CreateStaticWebAction
    Inherits EngineAction

    Private _Site As IO.DirectoryInfo
    Private _OutputDirectory As IO.DirectoryInfo
    ''' <summary>
    ''' Caps the number of ConversionDictionary entries, not only the rendered pages, since an
    ''' anchored URL takes an entry too; past the cap, new links are left as written.
    ''' </summary>
    Private _MaxPages As Integer = 100000
    ''' <summary>
    ''' Maps each normalized URL to the output name built by AttachQueryToFileName; a URL that is
    ''' already a key is never queued again.
    ''' </summary>
    Friend ReadOnly ConversionDictionary As New StringDictionary(Of String)
    ''' <summary>
    ''' FIFO, so pages render in order of discovery, with the seeded routes first.
    ''' </summary>
    Private ReadOnly Queue As New Queue(Of QueueItem)
    ''' <summary>
    ''' Holds one entry per occurrence, because broken URLs never enter ConversionDictionary; the
    ''' report counts repeats from this list.
    ''' </summary>
    Private ReadOnly BrokenLinks As New List(Of String)
    ''' <summary>
    ''' Absolute links are collected here and never crawled; duplicates are kept so that they can be
    ''' counted.
    ''' </summary>
    Private ReadOnly ExternalLinks As New List(Of Uri)
    Private RouteServer As SiteRouter
    ''' <summary>
    ''' The same user object is sent with every page request.
    ''' </summary>
    Private User As New AuthenticatedUser
    ''' <summary>
    ''' Holds every item ever queued and is never emptied; together with the queue length it gives
    ''' the number of generated pages.
    ''' </summary>
    Private AllItems As New List(Of QueueItem)

    Public Sub New()

    End Sub

    Public Property Site As IO.DirectoryInfo
        Get
            Return _Site
        End Get
        Set(value As IO.DirectoryInfo)
            _Site = value
        End Set
    End Property

    Public Property OutputDirectory As IO.DirectoryInfo
        Get
            Return _OutputDirectory
        End Get
        Set(value As IO.DirectoryInfo)
            _OutputDirectory = value
        End Set
    End Property

    Public Property MaxPages As Integer
        Get
            Return _MaxPages
        End Get
        Set(value As Integer)
            _MaxPages = value
        End Set
    End Property

    Public Overrides Sub Invoke(engine As EngineContext)
        If OutputDirectory Is Nothing Then Throw New ArgumentNullException(String.Format(Language.Literals.OutputFolderNotSpecifiedParameterBetweenParentheses, NameOf(OutputDirectory)))
        If Site Is Nothing Then Throw New ArgumentNullException(String.Format(Language.Literals.PageToGenerateNotSpecifiedParameter, NameOf(Site)))
        RouteServer = New SiteRouter(Site)
        OutputDirectory.CreateIfNotExists
        ' The report file gets a placeholder before crawling starts; ActualizarInfo overwrites it
        ' once at least one item has been queued.
        GenerationInfoFile.CreateIfNotExists
        GenerationInfoFile.WriteText($"<html/>")
        ' Resource directories are copied as they are; EnqueueUrl never queues them, so links into
        ' them point at these copies.
        For Each d In Site.GetResourcesDirectories
            d.CopyResourcesDirectoryTo(OutputDirectory)
        Next
        CreateStaticDocuments(engine, Me.Logger)
    End Sub

    Public Sub CreateStaticDocuments(engine As EngineContext, logger As Logger)
        ' Seeds have no parent, so their Level is 0.
        For Each route As PathString In RouteServer.ParameterlessRoutes
            EnqueueUrl(route.ToString, Nothing)
        Next
        Dim n = 0
        ' Queue.Count converts to Boolean, so the loop runs while it is nonzero; pages found
        ' during the loop are appended and rendered in the same run.
        Do While Queue.Count
            Dim item = Queue.Dequeue
            Try
                CreateDocument(item, engine, logger)
            Catch ex As Exception
                ' Any failure stops the whole run, and the wrapping exception names the page that
                ' failed.
                Throw New CronoException(String.Format(Language.Literals.UnexpectedProblemGeneratingThePageParameter, item.Uri.ToString), ex)
            End Try
            n += 1
            ' With 25 pages the report is written after pages 10 and 20, and once more after the
            ' loop.
            If n Mod 10 = 0 Then
                ActualizarInfo()
            End If
        Loop
        ActualizarInfo
    End Sub

    Private Sub CreateDocument(item As QueueItem, engine As EngineContext, logger As Logger)
        Dim url = item.Uri
        ' The key is present because EnqueueUrl adds it before it queues the item.
        Dim copyName = ConversionDictionary(url.ToString)
        ' The file takes the decoded name a static server looks for (city/Cádiz.html for city/C%C3%A1diz.html).
        Dim file = OutputDirectory.Combine(System.Uri.UnescapeDataString(copyName).TrimStart("/"c))
        file.Directory.CreateIfNotExists
        logger.WriteLine(String.Format(Language.Literals.GeneratingParameterBetweenQuotes, url))
        Dim request As New ServerRequest(url, User)
        Dim response = RouteServer.GetResponse(request)
        ' A response that does not parse as XML aborts the run. An empty DOCTYPE subset ([]) would
        ' put browsers in quirks mode, so it is dropped.
        Dim xDocument = response.StringContent.TryToXml?.RemoveEmptyDocumentTypeDeclaration
        If xDocument IsNot Nothing Then
            ' Records the source URL on the root element of HTML output.
            If xDocument.IsHtml Then xDocument.Root.AddAttribute("data-query", url.ToString)
            For Each att In xDocument.UriAttributes
                Dim src = att.Value
                Dim uri = src.ToUri
                ' Absolute URLs point outside the site and are left unchanged.
                If uri.IsAbsolute Then
                    ExternalLinks.Add(uri)
                ElseIf Not att.Parent.IsForm Then
                    Dim str = GetNormalizedUrl(url, src)
                    ' EnqueueUrl returns the output name of a page, the URL itself for broken or
                    ' resource links, or Nothing once MaxPages blocks a new URL, which leaves the
                    ' attribute as written.
                    Dim added = EnqueueUrl(str, item)
                    If added IsNot Nothing Then
                        ' The new value is a path relative to the current page rather than a
                        ' site-rooted one.
                        att.Value = url.AbsolutePathString.PathTo(added)
                    End If
                End If
            Next
            file.WriteText(xDocument.ToString())
        Else
            Throw New CronoException(String.Format(Language.Literals.NotValidXMLFileParameterBetweenParenthesesColonParameter, url, file.FullName))
        End If
    End Sub

    <NoSerialize>
    Public ReadOnly Property GenerationInfoFile As IO.FileInfo
        Get
            Return OutputDirectory.Combine("GenerationInfo.html")
        End Get
    End Property

    Private Function GetNormalizedUrl(url As Uri, targetUrl As String) As String
        ' A query-only or anchor-only link resolves against the current page path. Any other
        ' relative link (a folder's "docs/" too) resolves against the page's directory.
        If targetUrl.ToUri.IsSelfUri AndAlso Not targetUrl.Split("?"c, "#"c).First.Contains("/") Then
            Return "/" & url.GetAbsolutePath + targetUrl.ToUri.GetQueryAndAnchor
        Else
            ' Trimming and then prefixing one "/" gives every result a single leading slash, so
            ' equal targets yield equal ConversionDictionary keys whatever CombineUrl returns.
            Return "/" & (url.GetDirectory & "/").ToUri.CombineUrl(targetUrl).ToString.TrimStart("/"c)
        End If
    End Function

    Private Function EnqueueUrl(url As String, parent As QueueItem) As String
        ' A URL that is already known skips this block and just returns its stored name; once
        ' Count equals MaxPages, unknown URLs skip it too and get Nothing back.
        If Not ConversionDictionary.ContainsKey(url) And Not ConversionDictionary.Count = MaxPages Then
            Dim uri = url.ToUri
            Dim target = uri.AbsolutePathString
            Dim route = RouteServer.GetRoute(target)
            ' AndAlso binds tighter than OrElse, so a link is broken when it has no route at all,
            ' or when its route is a resource directory but the target does not exist.
            If route Is Nothing OrElse route.IsResourcesDirectory AndAlso Not RouteServer.Exists(target) Then
                ' The URL is not added to ConversionDictionary, so each later occurrence is
                ' recorded and counted again.
                BrokenLinks.Add(url)
                Return url
            End If
            If route.IsResourcesDirectory Then
                ' no enqueues directories
                Return url
            End If
            ' The query becomes part of the file name, so one path with different queries yields
            ' different files.
            Dim copyName = uri.AttachQueryToFileName.ToString
            ConversionDictionary.Add(url, copyName)
            ' An anchored URL gets only a name mapping; the page itself is queued under its
            ' anchor-free URL, so links to two anchors of one page share a single render.
            If uri.HasAnchor Then
                EnqueueUrl(uri.RemoveAnchor.ToString, parent)
            Else
                Dim item As New QueueItem(uri, parent)
                AllItems.Add(item)
                Me.Queue.Enqueue(item)
            End If

        End If
        ' For a URL added above, this is copyName; otherwise it is the stored name, or Nothing
        ' when the cap blocked the URL.
        Return ConversionDictionary.ItemOrNothing(url)
    End Function

    ''' <summary>
    ''' Does nothing until an item has been queued. The start time is the first item's CreatedTime.
    ''' Generated pages are AllItems minus pending: with 250 detected and 40 pending, 210 are
    ''' counted, and the speed divides 210 by the elapsed seconds.
    ''' </summary>
    Public Sub ActualizarInfo(Optional fullMode As Boolean = False)
        Dim sb As New StringBuilder
        If AllItems.Count Then
            Dim inicio = AllItems.First.CreatedTime
            sb.AppendLine("# Generation statistics")
            sb.AppendLine()
            sb.AppendLine($"- **Start time:** {inicio.ToIsoFormatWithTime}")
            sb.AppendLine($"- **Pages detected:** {AllItems.Count.ToString("N0")}")
            sb.AppendLine($"- **Generated pages:** {(AllItems.Count - Queue.Count).ToString("N0")}")
            sb.AppendLine($"- **Duration:** {inicio.MinutesElapsed(2).ToString("N2")} minutes.")
            sb.AppendLine($"- **Pending pages:** {Queue.Count.ToString("N0")}")
            sb.AppendLine($"- **External links:** {ExternalLinks.Count.ToString("N0")}")
            Dim speed = Math.Round((AllItems.Count - Queue.Count) / inicio.SecondsElapsed(2), 1)
            sb.AppendLine($"- **Speed:** {speed.ToString("N1")} pages per second.")
            If Not Queue.IsEmpty Then
                sb.AppendLine("# Pending pages")
                For Each item In Queue
                    sb.AppendLine($"- {item.Uri.ToString}")
                Next
            End If
            If BrokenLinks.IsNotEmpty Then
                sb.AppendLine("# Broken internal links")
                sb.AppendLine()
                ' Each distinct broken link is listed once, followed by its number of occurrences.
                For Each link In BrokenLinks.Distinct
                    Dim count = BrokenLinks.Where(Function(u) u = link).Count
                    sb.AppendLine($"- {link} ({count})")
                Next
            End If
            ' Full mode splits the external links into images and others; images that fail
            ' Accesible are listed as broken with their occurrence counts.
            If fullMode Then
                Dim imagenes = ExtensionesDeUri.DistinctUris(ExternalLinks).Where(Function(i) i.IsImage).OrderBy(Function(u) u.ToString).ToList
                sb.AppendLine("# Broken external links (images)")
                sb.AppendLine()
                Dim broken = imagenes.Where(Function(i) Not i.Accesible).ToList
                If broken.IsNotEmpty Then
                    For Each link In broken
                        Dim count = ExternalLinks.Where(Function(u) u.ToString = link.ToString).Count
                        sb.AppendLine($"- {link.ToString} ({count})")
                    Next
                Else
                    sb.AppendLine(Language.Literals.AllImagesAreAccesibleCheck)
                End If
                Dim others = ExternalLinks.Where(Function(i) Not i.IsImage)
                If others.IsNotEmpty Then
                    sb.AppendLine("# External links (no images)")
                    sb.AppendLine()
                    For Each link In others.Distinct.OrderBy(Function(u) u.ToString)
                        Dim count = others.Where(Function(u) u.ToString = link.ToString).Count
                        Dim isImg As String = String.Empty
                        sb.AppendLine($"- {isImg} {link.ToString} ({count})")
                    Next
                End If
                If imagenes.IsNotEmpty Then
                    sb.AppendLine("# External links (images)")
                    sb.AppendLine()
                    For Each link In imagenes.Distinct.OrderBy(Function(u) u.ToString)
                        Dim count = ExternalLinks.Where(Function(u) u.ToString = link.ToString).Count
                        sb.AppendLine($"- {link.ToString} ({count})")
                    Next
                End If
            End If
            ' The Markdown is converted by MarkDownTransform and replaces the previous report.
            Dim result = sb.ToString.MarkDownTransform
            GenerationInfoFile.WriteText(result.ToString)
        End If
    End Sub

    Public Class QueueItem
        ''' <summary>
        ''' A child is one level deeper than the page that linked to it. CreatedTime is the enqueue
        ''' time, and the first item's value serves as the run's start.
        ''' </summary>
        Public Sub New(uri As Uri, parent As QueueItem)
            CreatedTime = Date.Now
            Me.Uri = uri
            If parent IsNot Nothing Then
                Level = parent.Level + 1
            End If
        End Sub

        Public Property Level As Integer
        Public Property Uri As Uri
        Public Property CreatedTime As Date

    End Class
End Class

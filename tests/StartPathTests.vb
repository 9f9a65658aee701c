Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Net.Sockets
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql

''' <summary>
''' The steps of the program's start that run without a window (DorsaVel Start.Main and
''' StartApplication), one test each, through the classes the start calls.
''' </summary>
<Collection(StartPathCollection.Name)>
Public Class StartPathTests

    ''' <summary>
    ''' The collection fixture, built once for every test of the "Start path" collection and
    ''' disposed after the last one, so its environment variables, folders and HTTP server hold for
    ''' all of these tests.
    ''' </summary>
    Private ReadOnly Machine As StartPathMachine

    Public Sub New(machine As StartPathMachine)
        Me.Machine = machine
    End Sub

    <Fact>
    Public Sub TheEmergencyCheckForcesTheUpdateOnlyWhenTheStopFileIsThere()
        ' Publishing 2.0.0 first gives the check a release to report once the stop file is there.
        Machine.Publish("2.0.0")
        ' The stop file must start absent, so the first Check is a baseline that may log no
        ' "Emergency Stop" item.
        Dim stopFile = Files.EmergencyStop
        Assert.False(stopFile.Exists)

        EmergencyStop.Check()
        Assert.Empty(Logged("Emergency Stop"))

        ' Any content will do. The Finally deletes the file even if Check throws, so later tests
        ' start without it.
        File.WriteAllText(stopFile.FullName, "stop")
        Try
            EmergencyStop.Check()
        Finally
            stopFile.Delete()
        End Try
        ' Single over every logged item also proves the first Check added none. The steps are the
        ' items whose Parent is that one.
        Dim emergency = Assert.Single(Logged("Emergency Stop"))
        Dim steps = SessionInformation.AllItems.Where(Function(i) i.Parent Is emergency).Select(Function(i) i.Description).ToList
        Assert.Contains("Se ha encontrado una actualización (2.0.0).", steps)
        ' The test folder is no Squirrel installation, so nothing is unzipped.
        Assert.Contains("No se ha encontrado SquirrelRoot.", steps)
        Assert.Contains("Ha finalizado la actualización forzosa.", steps)
    End Sub

    <Fact>
    Public Sub TheSessionLogNestsWhatTheStartDoesUnderItsStep()
        ' Add with a body runs it as a step and returns its item: what the body logs gets that
        ' item as Parent, and its EndTime is set once the body returns.
        Dim start = SessionInformation.Add("StartApplication",
            Sub()
                SessionInformation.Add(Literals.Startup)
                SessionInformation.Add($"Squirrel UpdateExe: {Files.UpdateExe.ExistsInfo}")
                Audit.TryPostSession()
            End Sub)

        Assert.True(start.EndTime.HasValue)
        Dim steps = SessionInformation.AllItems.Where(Function(i) i.Parent Is start).ToList
        ' Only the first two children are compared in order, since the audit posts its item from
        ' the background. "(none)" is what ExistsInfo gives here, with no UpdateExe in the test
        ' folder.
        Assert.Equal({Literals.Startup, "Squirrel UpdateExe: (none)"}, steps.Take(2).Select(Function(i) i.Description))
        ' Checked on the children present when the list was taken: each starts strictly after its
        ' parent.
        Assert.All(steps, Sub(i) Assert.True(i.StartTime > start.StartTime))
        ' The audit runs in the background and is logged under the step that started it.
        Dim until = Date.Now.AddSeconds(20)
        ' Polls every 50 ms until a finished "Audit" child appears or 20 seconds pass; the assert
        ' below fails if the deadline came first.
        While Not SessionInformation.AllItems.Any(Function(i) i.Parent Is start AndAlso i.Description = "Audit" AndAlso i.EndTime.HasValue) AndAlso Date.Now < until
            Threading.Thread.Sleep(50)
        End While
        Assert.Contains(SessionInformation.AllItems, Function(i) i.Parent Is start AndAlso i.Description = "Audit" AndAlso i.EndTime.HasValue)
    End Sub

    <Fact>
    Public Sub TheUpdateCheckFindsANewerVersionOnTheUpdateLocationAndDownloadsIt()
        ' The package bytes are kept so the download can be compared byte for byte.
        Dim published = Machine.Publish("2.0.0")

        ' The fixture points the program at its local server through SYDADEX_UPDATES_URL, so the
        ' check reads the releases published above.
        Dim update = AutomaticUpdates.AvailableUpdateItem

        Assert.NotNull(update)
        Assert.Equal("2.0.0", update.Version)
        ' Requests holds each unescaped path the server got, so this shows last.json was asked for
        ' under the release's folder.
        Assert.Contains($"/{AutomaticUpdates.ReleaseName}/last.json", Machine.Requests)
        ' The test folder is no Squirrel installation; from one, the start downloads the package.
        Assert.Null(SydadexDirectories.SquirrelRoot)
        Dim shares As New List(Of Double)
        ' Each progress report adds its Percentage to shares.
        Dim progress As New NugetDownloadProgress(Sub(p) shares.Add(p.Percentage)) With {.LastVersionAvailable = update.Version.TryToVersion}
        Dim nupkg = AutomaticUpdates.DownloadNugetToTempDirectory(update, progress)
        Assert.Equal(published, File.ReadAllBytes(nupkg.FullName))
        ' The last share reported is 1.0, the whole package.
        Assert.Equal(1.0, shares.Last)
        ' The download also leaves a file beside the package that holds the version.
        Assert.Equal("2.0.0", File.ReadAllText(Path.Combine(nupkg.DirectoryName, Audit.LastTxt)))
    End Sub

    <Fact>
    Public Sub TheUpdateCheckFindsNoneWhenTheUpdateLocationHoldsTheRunningVersion()
        ' Publishes the running version itself. Requests is shared by the whole collection, so its
        ' count is kept to look only at the requests made after this point.
        Machine.Publish(EntryAssembly.CurrentVersion.ToString)
        Dim asked = Machine.Requests.Count

        Assert.Null(AutomaticUpdates.AvailableUpdateItem)
        ' With nothing newer on the server, the check asked for last.txt.
        Assert.Contains($"/{AutomaticUpdates.ReleaseName}/last.txt", Machine.Requests.Skip(asked))
    End Sub

    <Fact>
    Public Sub AnUnsignedLocalUpdatesFileWithALaterDateLeavesTheExpiry()
        ' The updates file beside the entry assembly. It must not exist yet, and the Finally
        ' removes it so that no later test reads it.
        Dim updates = New FileInfo(Path.Combine(EntryAssembly.Directory.FullName, UpdateInfo.Filename))
        Assert.False(updates.Exists)
        Dim shipped = CommonResources.UpdateInfo
        ' The copy keeps the shipped release data but moves the expiry 200 days ahead.
        Dim later = Date.Today.AddDays(200)
        ' Written as the release's build step writes it (MsBuildAction).
        Dim text = New UpdateInfo With {.ReleaseName = shipped.ReleaseName, .Name = shipped.Name, .Version = shipped.Version,
                                        .PublicationDate = shipped.PublicationDate, .VersionExpirationDate = later}.SydadexSerialize()
        Try
            File.WriteAllText(updates.FullName, text)
            ' The version still counts as expired, so the later date in this unsigned local file
            ' is not taken.
            Assert.True(AutomaticUpdates.CurrentVersionIsExpired)
        Finally
            updates.Delete()
        End Try
    End Sub

    <Fact>
    Public Sub TheHistoryCountsEachStartOfTheRunningVersion()
        ' The history file must start absent, so the counts come from these two starts alone.
        Assert.False(Files.HistoryData.Exists)

        ' Each call goes through a fresh Read, so the count of 2 shows that each start is stored
        ' and read back.
        History.Read.OnStartup()
        History.Read.OnStartup()

        Dim read = History.Read
        Assert.Equal(2, read.StartupsCount)
        Assert.Equal(2, read.CurrentVersion.StartupsCount)
        Assert.Single(read.InstalledVersions)
        ' A start also writes the running version's display string to its own file.
        Assert.Equal(EntryAssembly.CurrentVersion.DisplayString, File.ReadAllText(Files.CurrentVersion.FullName))
    End Sub

    <Fact>
    Public Sub TheInstancesFileKeepsThisProgramAndDropsOnesThatEnded()
        ' "true" exits at once, so after WaitForExit its Id belongs to a process that has ended.
        Dim ended = Process.Start("true")
        ended.WaitForExit()
        Instances.Save({New InstanceInfo With {.ProcessId = ended.Id}})

        ' The save without arguments rewrites the file. The single entry left holds this process's
        ' id: the ended one is dropped.
        Instances.Save()

        Dim saved = Files.InstancesData.TryCronoDeserialize(Of List(Of InstanceInfo))
        Assert.Equal(Environment.ProcessId, Assert.Single(saved).ProcessId)
    End Sub

    ''' <summary>
    ''' Items whose description equals the text exactly, materialized so that later logging does not
    ''' change the result.
    ''' </summary>
    Private Shared Function Logged(description As String) As IEnumerable(Of SessionInformationItem)
        Return SessionInformation.AllItems.Where(Function(i) i.Description = description).ToList
    End Function

End Class

''' <summary>
''' These steps change settings of the whole process (environment variables) and files beside the
''' program, so they run alone, after the other tests.
''' </summary>
<CollectionDefinition(StartPathCollection.Name, DisableParallelization:=True)>
Public Class StartPathCollection
    Implements ICollectionFixture(Of StartPathMachine)
    ''' <summary>
    ''' Used both by CollectionDefinition and by the Collection attribute of StartPathTests. The two
    ''' must match for the tests to get this fixture and run without parallelization.
    ''' </summary>
    Public Const Name As String = "Start path"
End Class

''' <summary>
''' An update location on this machine (a small HTTP server on 127.0.0.1 serving a folder laid out
''' as the release's public folder), the program pointed at it by its setting, and user-data and
''' temporary folders of its own; the settings are put back afterwards.
''' </summary>
Public Class StartPathMachine
    Implements IDisposable

    ''' <summary>
    ''' A new folder per fixture; everything the fixture creates lies under it, and Dispose deletes
    ''' it.
    ''' </summary>
    Public ReadOnly Root As DirectoryInfo = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "startpath-" & Guid.NewGuid().ToString("N")))
    ''' <summary>
    ''' A concurrent queue, because Serve enqueues on a pool thread while the tests read it.
    ''' </summary>
    Public ReadOnly Requests As New Concurrent.ConcurrentQueue(Of String)
    Private ReadOnly Site As DirectoryInfo = Root.CreateSubdirectory("public")
    Private ReadOnly Listener As New HttpListener
    ''' <summary>
    ''' Each variable's value before the fixture changed it, null if it was unset, put back in
    ''' Dispose.
    ''' </summary>
    Private ReadOnly OldSettings As New Dictionary(Of String, String)

    Public Sub New()
        ' Data, configuration and temporary files go to subfolders of Root. Config.Reload comes
        ' after all three, so it reads the new values.
        Setting("XDG_DATA_HOME", Root.CreateSubdirectory("data").FullName)
        Setting("XDG_CONFIG_HOME", Root.CreateSubdirectory("config").FullName)
        Setting("TMPDIR", Root.CreateSubdirectory("tmp").FullName)
        Config.Reload()
        ' Port 0 makes the system pick a free loopback port. The probe is stopped so that
        ' HttpListener can take that port.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim url = $"http://127.0.0.1:{DirectCast(probe.LocalEndpoint, IPEndPoint).Port}/"
        probe.Stop()
        Listener.Prefixes.Add(url)
        Listener.Start()
        ' Serve runs on a pool thread until Dispose closes the listener.
        Task.Run(AddressOf Serve)
        ' Set only after the listener has started.
        Setting("SYDADEX_UPDATES_URL", url)
    End Sub

    ''' <summary>
    ''' Publishes a release of the program: its package and the files the release pipeline leaves
    ''' beside it (RELEASES, last.json, last.txt). Gives the package's bytes.
    ''' </summary>
    Public Function Publish(version As String) As Byte()
        Dim name = AutomaticUpdates.ReleaseName
        Dim folder = Site.CreateSubdirectory(name)
        ' For example, version 2.0.0 gives "{release}-2.0.0-full.nupkg" in the release's folder.
        Dim package = Path.Combine(folder.FullName, $"{name}-{version}-full.nupkg")
        ' Several tests publish the same version. The old package is removed because
        ' ZipArchiveMode.Create writes a new file.
        File.Delete(package)
        Using zip = ZipFile.Open(package, ZipArchiveMode.Create)
            ' One entry naming the release and version, so packages of different versions differ.
            Using w As New StreamWriter(zip.CreateEntry("lib/net10.0/readme.txt").Open())
                w.Write($"{name} {version}")
            End Using
        End Using
        ' Read after the archive is closed, so the bytes are the finished file.
        Dim bytes = File.ReadAllBytes(package)
        ' The support files describe the package just written: its name and byte length.
        AutomaticUpdates.SaveSupportFiles(New ReleaseItem With {.ReleaseName = name, .Version = version, .Date = Date.Today,
                                                                .FileName = Path.GetFileName(package), .Length = bytes.Length,
                                                                .UpdateLocation = $"{Uris.UpdateBase}{name}/"}, folder)
        Return bytes
    End Function

    Private Sub Serve()
        While Listener.IsListening
            Dim context As HttpListenerContext
            Try
                ' GetContext blocks. Once Dispose closes the listener it throws one of the
                ' filtered exceptions, and Serve returns.
                context = Listener.GetContext()
            Catch ex As Exception When TypeOf ex Is HttpListenerException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
                Return
            End Try
            Dim requested = Uri.UnescapeDataString(context.Request.Url.AbsolutePath)
            Requests.Enqueue(requested)
            ' The leading slash is trimmed so that Path.Combine treats the path as relative to
            ' Site rather than as rooted.
            Dim file = New FileInfo(Path.Combine(Site.FullName, requested.TrimStart("/"c)))
            Using response = context.Response
                ' Only an existing file whose full path lies under Site is sent; any other path
                ' gets 404.
                If file.Exists AndAlso file.FullName.StartsWith(Site.FullName) Then
                    Dim bytes = IO.File.ReadAllBytes(file.FullName)
                    response.ContentLength64 = bytes.Length
                    response.OutputStream.Write(bytes, 0, bytes.Length)
                Else
                    response.StatusCode = 404
                End If
            End Using
        End While
    End Sub

    Private Sub Setting(name As String, value As String)
        OldSettings(name) = Environment.GetEnvironmentVariable(name)
        Environment.SetEnvironmentVariable(name, value)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The listener is closed first so that Serve stops. The variables are then put back, and
        ' Config.Reload reads them again. A folder that is still in use does not fail the dispose.
        Listener.Close()
        For Each old In OldSettings
            Environment.SetEnvironmentVariable(old.Key, old.Value)
        Next
        Config.Reload()
        Try
            Root.Delete(True)
        Catch ex As IOException
        End Try
    End Sub

End Class

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports ValmeZo

''' <summary>
''' The Calendas client of a signed-in user against a small server on this machine (one class at a
''' time: the Calendas address is a setting of the process).
''' </summary>
<Collection("Calendas address")>
Public Class CalendasClientTests

    <Fact>
    Public Sub ASignedInCalendasClientSendsItsAuthorizationWithEveryVerbAndARawCallGivesTheAnswer()
        ' Running EngineJobsTests' shared constructor now means its one-time setting of the
        ' Calendas address happens before this test sets the variable, not while the test is
        ' running.
        Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(GetType(EngineJobsTests).TypeHandle)
        Dim port = ReleaseServices.FreePort()
        Dim listener As New HttpListener
        listener.Prefixes.Add($"http://127.0.0.1:{port}/")
        listener.Start()
        Dim before = Environment.GetEnvironmentVariable("SYDADEX_CALENDAS_API_URL")
        Environment.SetEnvironmentVariable("SYDADEX_CALENDAS_API_URL", $"http://127.0.0.1:{port}/")
        ' seen is filled on the server thread. It is read only after all three client calls have
        ' returned, and each call waits for its response.
        Dim seen As New List(Of String)
        ' The server answers exactly three requests. It records verb, path and Authorization
        ' header, and returns plain text for a /raw path and a JSON message otherwise.
        Task.Run(Sub()
                 For i = 1 To 3
                     Dim context = listener.GetContext()
                     seen.Add($"{context.Request.HttpMethod} {context.Request.Url.AbsolutePath} {context.Request.Headers("Authorization")}")
                     Dim body = Text.Encoding.UTF8.GetBytes(If(context.Request.Url.AbsolutePath.EndsWith("/raw"), "raw event",
                                                               New JsonMessage("ok").JsonSerialize))
                     context.Response.OutputStream.Write(body, 0, body.Length)
                     context.Response.Close()
                 Next
             End Sub)
        Try
            ' The WebToken's two parts reach the server joined as "access|id" in the Authorization
            ' header.
            Dim client As New CalendasClient(New WebToken("access", "id"))
            client.Follow("p1")
            client.DeleteProject("p1")
            Dim raw = client.GetEventRaw("p1", "e1")

            ' The expected order is Follow as POST, DeleteProject as DELETE on the calendars path,
            ' then GetEventRaw as GET on the raw event path, each with the same header.
            Assert.Equal({"POST /v1/follow/p1 access|id", "DELETE /v1/calendars/p1 access|id", "GET /v1/events/p1/e1/raw access|id"}, seen)
            ' GetEventRaw returns the HTTP response without parsing it, so its body is the
            ' server's plain text.
            Assert.Equal("raw event", raw.Content.ReadAsStringAsync().Result)
        Finally
            Environment.SetEnvironmentVariable("SYDADEX_CALENDAS_API_URL", before)
            listener.Close()
        End Try
    End Sub

End Class

''' <summary>
''' Settings of the whole process (the proxy, the machine's configuration folder), so these run
''' alone, with the start path's folders.
''' </summary>
<Collection(StartPathCollection.Name)>
Public Class MachineSettingsTests

    ''' <summary>
    ''' The collection fixture gives the start path's folders, whose Root holds the custom
    ''' configuration folder used below.
    ''' </summary>
    Private ReadOnly Machine As StartPathMachine

    Public Sub New(machine As StartPathMachine)
        Me.Machine = machine
    End Sub

    ''' <summary>Starts the proxy, which answers ok to one request: the task gives that request's first line.</summary>
    Friend Shared Function FirstRequestLine(proxy As TcpListener) As Task(Of String)
        ' The listener is started before the task is returned, so its port is already accepting
        ' connections when the caller sends the request.
        proxy.Start()
        Return Task.Run(Function()
                            ' The proxy serves exactly one client. The Using block closes the
                            ' connection once the answer is written.
                            Using client = proxy.AcceptTcpClient(), stream = client.GetStream(), reader As New StreamReader(stream)
                                ' Only the first line is read. For a proxied request it carries
                                ' the full target address, not only the path.
                                Dim line = reader.ReadLine()
                                ' Content-Length 2 matches the two bytes of "ok", so the client
                                ' can finish reading without waiting for the connection to close.
                                Dim answer = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Length: 2" & vbCrLf & vbCrLf & "ok")
                                stream.Write(answer, 0, answer.Length)
                                Return line
                            End Using
                        End Function)
    End Function

    <Fact>
    Public Sub TheProgramsRequestsGoThroughTheProxyOfTheSettings()
        ' Port 0 lets the system choose a free port, which is then read back from LocalEndpoint.
        Dim proxy As New TcpListener(IPAddress.Loopback, 0)
        Dim asked = FirstRequestLine(proxy)
        Dim before = Config.Common.Environment
        Config.Common.Environment = New EngineContext With {.Proxy = New NetworkProxy With {
            .ProxyType = ProxyTypes.Proxy, .Address = "http://127.0.0.1", .Port = DirectCast(proxy.LocalEndpoint, IPEndPoint).Port}}
        Try
            ' Init applies the new environment to the process. The Finally calls it again after
            ' restoring the old environment.
            Config.Common.Init()

            ' The host does not need to exist, because the proxy answers every request itself.
            Assert.Equal("ok", New Uri("http://updates.example/SydadexEtl/last.txt").DownloadString(5000))
            ' A request line with the absolute address proves the download went through the proxy
            ' and not straight to the host.
            Assert.Equal("GET http://updates.example/SydadexEtl/last.txt HTTP/1.1", asked.Result)
        Finally
            Config.Common.Environment = before
            Config.Common.Init()
            proxy.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub TwentyHyperlinkCallsToAKeepAliveServerLeaveAtMostOneConnectionOpen()
        Dim server As New TcpListener(IPAddress.Loopback, 0)
        server.Start()
        Dim open = 0
        Dim answer = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Length: 2" & vbCrLf & vbCrLf & "ok")
        ' Each accepted connection is served on its own task and counted in open while it lasts.
        ' Interlocked keeps the count right across those tasks.
        Task.Run(Sub()
                     While True
                         Dim accepted = server.AcceptTcpClient()
                         Threading.Interlocked.Increment(open)
                         Task.Run(Sub()
                                      Using client = accepted, stream = client.GetStream(), reader As New StreamReader(stream)
                                          Dim line = reader.ReadLine()
                                          While line IsNot Nothing
                                              ' A blank line ends a request's headers, and a GET
                                              ' has no body, so each blank line gets one answer.
                                              ' The connection stays open for further requests
                                              ' until the client closes it and ReadLine returns
                                              ' Nothing.
                                              If line = "" Then stream.Write(answer, 0, answer.Length)
                                              line = reader.ReadLine()
                                          End While
                                      End Using
                                      Threading.Interlocked.Decrement(open)
                                  End Sub)
                     End While
                 End Sub)
        Try
            Dim url As New Uri($"http://127.0.0.1:{DirectCast(server.LocalEndpoint, IPEndPoint).Port}/refresh")
            ' Twenty calls in a row each have to read the full answer.
            For i = 1 To 20
                Assert.Equal("ok", url.GetAsync().Result.Content.ReadAsStringAsync().Result)
            Next
            ' SpinUntil waits up to 5000 ms for the count to fall to at most one. If it does not,
            ' the message reports how many connections are still open.
            Assert.True(Threading.SpinWait.SpinUntil(Function() open <= 1, 5000), $"{open} connections open")
        Finally
            server.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub TheConfigurationFolderGoesBackToTheDefaultWhenTheCustomOneIsTurnedOff()
        ' The machine file is saved byte for byte so the Finally can restore it exactly and
        ' reload.
        Dim machineFile = Files.Machine
        Dim before = File.ReadAllBytes(machineFile.FullName)
        Dim custom = Machine.Root.CreateSubdirectory("custom-config")
        Try
            ' As the configuration folder panel saves the choice.
            Config.Machine.UseMachineConfiguration = True
            Config.Machine.ConfigurationDirectory = custom
            Config.Machine.Save()
            ' With the custom folder turned on, the common configuration file must lie in that
            ' folder.
            Assert.Equal(custom.FullName, Files.CommonConfiguration.DirectoryName)

            ' ConfigurationDirectory still points at the custom folder, so the default must come
            ' from UseMachineConfiguration being False alone.
            Config.Machine.UseMachineConfiguration = False
            Config.Machine.Save()
            Assert.Equal(SydadexDirectories.DefaultConfigurationDirectory.FullName, Files.CommonConfiguration.DirectoryName)
        Finally
            ' Writing the saved bytes back and then reloading returns the configuration to what
            ' later tests expect.
            File.WriteAllBytes(machineFile.FullName, before)
            Config.Reload()
        End Try
    End Sub

End Class

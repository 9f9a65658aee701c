Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports ValmeZo

''' <summary>
''' Requests through the proxy the user saves in the settings (a setting of the process, so these
''' run with the start path's folders).
''' </summary>
<Collection(StartPathCollection.Name)>
Public Class ProxyFaultsTests

    Public Sub New(machine As StartPathMachine)
    End Sub

    <Fact>
    Public Sub AHyperlinkCalledFromAGridGoesThroughTheProxyOfTheSettings()
        Dim proxy As New TcpListener(IPAddress.Loopback, 0)
        Dim asked = MachineSettingsTests.FirstRequestLine(proxy)
        Dim before = Config.Common.Environment
        Try
            ' As the proxy panel saves it.
            Config.Common.Environment = New EngineContext With {
                .Proxy = New NetworkProxy With {.ProxyType = ProxyTypes.Proxy, .Address = "http://127.0.0.1", .Port = DirectCast(proxy.LocalEndpoint, IPEndPoint).Port}}
            Config.Common.Save()

            Using response = New Uri("http://reports.example/api/refresh").GetAsync().Result
                Assert.Equal("ok", response.Content.ReadAsStringAsync().Result)
            End Using
            Assert.Equal("GET http://reports.example/api/refresh HTTP/1.1", asked.Result)
        Finally
            Config.Common.Environment = before
            Config.Common.Save()
            proxy.Stop()
        End Try
    End Sub

End Class

Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' Connections and credentials kept in the common configuration (the common configuration is a
''' setting of the process, so these run with the start path's folders).
''' </summary>
<Collection(StartPathCollection.Name)>
Public Class SettingsProbeTests

    Public Sub New(machine As StartPathMachine)
    End Sub

    <Fact>
    Public Sub ANamedSourceFindsItsSavedConnectionBesideOneWithoutAName()
        ' The current connections are kept so the Finally can put them back and save them again.
        Dim before = Config.Common.Connections
        ' The first connection has no Name. A lookup by name must pass over it without failing.
        Config.Common.Connections = {New DatasourceGeneric With {.ConnectionString = "DSN=x"},
                                     New DatasourceGeneric With {.Name = "pg", .Dialect = SqlDialect.Ansi, .ConnectionString = "DSN=pg"}}
        ' Save followed by Reload makes the named lookups below read the connections back from the
        ' saved configuration.
        Config.Common.Save()
        Config.Reload()
        Try
            ' ActualDialect is resolved through the saved connection named pg, which gives Ansi.
            Assert.Equal(SqlDialect.Ansi, New DatasourceNamed With {.DatasourceName = "pg"}.ActualDialect)
            ' An unknown name does not throw. TestConnection returns a message built from the
            ' literal with the name filled in.
            Assert.Equal(String.Format(Language.Literals.DataBaseConnectionNotExistsParameter, "nope"),
                         New DatasourceNamed With {.DatasourceName = "nope"}.TestConnection().Message)
        Finally
            Config.Common.Connections = before
            Config.Common.Save()
        End Try
    End Sub

    <Fact>
    Public Sub TwoSavedCredentialsForOneHostAreKeptAndTheFirstIsSent()
        Dim before = Config.Common.Environment
        Try
            ' The two credentials share the host name but differ in scheme and port (http on the
            ' default port, https on 8443).
            Config.Common.Environment = New EngineContext With {.NetworkCredentials = {
                New HostNetworkCredentials With {.Host = New Uri("http://intranet.example"), .Username = "a", .Password = "1"},
                New HostNetworkCredentials With {.Host = New Uri("https://intranet.example:8443/"), .Username = "b", .Password = "2"}}}
            Config.Common.Save()
            Config.Reload()

            Assert.Equal(2, Config.Common.Environment.NetworkCredentials.Count)
            ' The request is https on the default port 443, which matches neither entry exactly.
            ' Because "a" is expected, the lookup goes by host name and returns the first matching
            ' entry.
            Assert.Equal("a", Globals.CredentialsFor(New Uri("https://intranet.example/x")).UserName)
        Finally
            Config.Common.Environment = before
            Config.Common.Save()
        End Try
    End Sub

    <Fact>
    Public Sub AProxyTypedWithoutSchemeAfterNoProxyIsSaved()
        Dim before = Config.Common.Environment
        Try
            ' The first save uses ProxyType None. The second save then replaces Proxy on the same
            ' Environment object, as the panel does.
            Config.Common.Environment = New EngineContext With {.Proxy = New NetworkProxy With {.ProxyType = ProxyTypes.None}}
            Config.Common.Save()
            ' As the proxy panel saves it.
            Config.Common.Environment.Proxy = New NetworkProxy With {.ProxyType = ProxyTypes.Proxy, .Address = "10.0.0.1", .Port = 8080}
            Config.Common.Save()
            Config.Reload()

            Assert.Equal("10.0.0.1", Config.Common.Environment.Proxy.Address)
        Finally
            Config.Common.Environment = before
            Config.Common.Save()
        End Try
    End Sub

    <Fact>
    Public Sub TheCredentialsOfAProxyWithoutSchemeGoToNoOtherProxy()
        Dim before = Config.Common.Environment
        Try
            ' The sequence starts from Auto, then switches to a proxy with credentials whose
            ' address has no scheme.
            Config.Common.Environment = New EngineContext With {.Proxy = New NetworkProxy With {.ProxyType = ProxyTypes.Auto}}
            Config.Common.Save()
            Config.Common.Environment.Proxy = New NetworkProxy With {.ProxyType = ProxyTypes.Proxy, .Address = "10.0.0.1", .Port = 8080, .Username = "u", .Password = "p"}
            Config.Common.Save()

            ' The check reads the process-wide WebRequest.DefaultWebProxy after the second Save
            ' and expects no credentials on it.
            Assert.Null(Net.WebRequest.DefaultWebProxy.Credentials)
        Finally
            Config.Common.Environment = before
            Config.Common.Save()
        End Try
    End Sub

End Class

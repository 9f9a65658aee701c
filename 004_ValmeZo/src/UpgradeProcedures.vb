' Upgrade performs one step. When no servers are configured, it registers the demo server and
' saves the common configuration.
Imports Sydadex.Sql

Public MustInherit Class UpgradeProcedures : Implements Sydadex.Sql.IStatic

    Public Shared Sub Upgrade()
        CreateDemoRegisteredServerIfNeeded()
    End Sub

    Private Shared Sub CreateDemoRegisteredServerIfNeeded()
        Dim NoExistenDefinidosServidores = Config.Common.Servers.IsNullOrEmpty
        If NoExistenDefinidosServidores Then
            Dim DemoServer = RegisteredServer.DemoServer

            ' The configuration is left untouched when no demo server is available, so the step
            ' runs again on the next call.
            If DemoServer IsNot Nothing Then
                Config.Common.Servers = {DemoServer}
                Config.Common.Save()
            End If
        End If
    End Sub

    Private Shared Sub MakeObsolete(file As IO.FileInfo)
        If file.Exists Then
            ' Renames the file by appending ".borrame" instead of deleting it.
            file.RenameFile(file.Name + ".borrame")
        End If
    End Sub

End Class

Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' Connections kept in the common configuration, used by name (the common configuration is a
''' setting of the process, so these run with the start path's folders).
''' </summary>
<Collection(StartPathCollection.Name)>
Public Class SettingsProbeTests

    Public Sub New(machine As StartPathMachine)
    End Sub

    <Fact>
    Public Sub ANamedSourceFindsItsSavedConnectionBesideOneWithoutAName()
        Dim before = Config.Common.Connections
        Config.Common.Connections = {New DatasourceGeneric With {.ConnectionString = "DSN=x"}, New DatasourceGeneric With {.Name = "pg", .Dialect = SqlDialect.Ansi, .ConnectionString = "DSN=pg"}}
        Config.Common.Save()
        Config.Reload()
        Try
            Assert.Equal(SqlDialect.Ansi, New DatasourceNamed With {.DatasourceName = "pg"}.ActualDialect)
            Assert.Equal(String.Format(Language.Literals.DataBaseConnectionNotExistsParameter, "nope"), New DatasourceNamed With {.DatasourceName = "nope"}.TestConnection().Message)
        Finally
            Config.Common.Connections = before
            Config.Common.Save()
        End Try
    End Sub

End Class

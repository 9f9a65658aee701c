' Holds the machine configuration settings. Save stores them through Files.Machine as
' IMachineConfiguration and then reloads Config.
Imports Sydadex.Sql

Public Class MachineConfiguration
    Implements IMachineConfiguration
    Public Property UseMachineConfiguration As Boolean Implements IMachineConfiguration.UseMachineConfiguration
    Public Property ConfigurationDirectory As IO.DirectoryInfo Implements IMachineConfiguration.ConfigurationDirectory

    Public Sub Save()
        Files.Machine.SaveObject(Of IMachineConfiguration)(Me)
        Config.Reload()
    End Sub

End Class

' Holds a server's settings as IServerConfiguration properties and persists them to the server
' configuration file through Save. It also derives update information from the install directory:
' UpdateFile points at the UPDATES file inside it, and InstalledVersion reads that file as
' UpdateInfo to report its version's display string.
Imports Sydadex.Sql

Public Class ServerConfiguration : Implements IServerConfiguration

    Public Property ServerName As String Implements IServerConfiguration.ServerName
    Public Property InstallDirectory As IO.DirectoryInfo Implements IServerConfiguration.InstallDirectory
    Public Property Bindings As IEnumerable(Of BindingConfiguration) Implements IServerConfiguration.Bindings
    Public Property ServerAddress As Uri Implements IServerConfiguration.ServerAddress
    Public Property LogDataBase As IDataSource Implements IServerConfiguration.LogDataBase
    Public Property IsLogEnabled As Boolean Implements IServerConfiguration.IsLogEnabled
    Public Property UseHttpsRedirection As Boolean Implements IServerConfiguration.UseHttpsRedirection

    Public Sub Save()

        Files.ServerConfiguration.SaveObject(Of IServerConfiguration)(Me)

    End Sub

    Public Property GoogleAuthKeys As GoogleAuthKeys Implements IServerConfiguration.GoogleAuthKeys

    Public ReadOnly Property UpdateFile As IO.FileInfo
        Get
            ' Nothing when no install directory is set.
            Return InstallDirectory?.Combine("UPDATES")
        End Get
    End Property

    Public ReadOnly Property InstalledVersion As String
        Get
            Dim UpdateInfo = UpdateFile.TrySydadexDeserialize(Of UpdateInfo)

            ' The null-conditional chain gives Nothing when no UpdateInfo is obtained or it has no
            ' Version.
            Return UpdateInfo?.Version?.DisplayString
        End Get
    End Property

End Class

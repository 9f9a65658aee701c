' A directory inside a GitHub drive. Path state comes from GitHubLocationBase, which exposes the
' drive as GitHub. Deleting, listing files and directories, and building accessible paths are all
' delegated to that drive, which receives this location. Combine and CombineDirectory build child
' locations by joining strings around one slash.
Imports ValmeZo
Imports Sydadex.Sql

<SDL("GITHUB DIRECTORY LOCATION")>
Public Class GitHubDirectoryLocation
    Inherits GitHubLocationBase
    Implements IDirectoryLocation

    Public ReadOnly Property DirectoryName As String Implements IDirectoryLocation.DirectoryName
        Get
            Return Me.GetName()
        End Get
    End Property

#Region "Constructors"
    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(path As GenericPathString)
        ' A fresh GitHubDrive is built from the full path, and only its Path part is kept as the
        ' directory path.
        Me.New(New GitHubDrive(path), path.Path)
    End Sub

    Public Sub New(git As GitHubDrive, path As String)
        MyBase.New(git, path)
    End Sub
#End Region

    Public Sub Create() Implements IDirectoryLocation.Create
    End Sub

    Public Overrides Sub Delete()
        GitHub.DeleteDirectory(Me)
    End Sub

    Public Function Combine(filePath As String) As IFileLocation Implements IDirectoryLocation.Combine
        ' For example, "docs/" plus "/readme.md" gives "docs/readme.md". An empty Path gives
        ' "/readme.md", which the final trim turns into "readme.md", so file paths never start
        ' with a slash.
        Dim resultingPath As String = $"{Path.TrimFinalSlash}/{filePath.TrimStartingSlash}".TrimStartingSlash
        Return New GitHubFileLocation(GitHub, resultingPath)
    End Function

    Public Function CombineDirectory(directoryPath As String) As IDirectoryLocation Implements IDirectoryLocation.CombineDirectory
        ' For example, "docs" plus "/img/" gives "docs/img/". Directory paths always end with a
        ' slash, but no final trim is applied, so an empty Path yields "/img/".
        Dim resultingPath As String = $"{Path.TrimFinalSlash}/{directoryPath.TrimStartingSlash().TrimFinalSlash}/"
        Return New GitHubDirectoryLocation(GitHub, resultingPath)
    End Function

    Public Function GetFiles(pattern As String, mode As IO.SearchOption) As IEnumerable(Of IFileLocation) Implements IDirectoryLocation.GetFiles
        Return GitHub.GetFiles(Me, pattern, mode)
    End Function

    Public Function GetDirectories() As IEnumerable(Of IDirectoryLocation) Implements IDirectoryLocation.GetDirectories
        Return GitHub.GetDirectories(Me)
    End Function
    Public Function GenerateAccessiblePath() As AccessiblePath Implements IDirectoryLocation.GenerateAccessiblePath
        Return GitHub.GenerateAccessiblePath(Me)
    End Function

    Public ReadOnly Property Drive() As IDrive Implements IDirectoryLocation.Drive
        Get
            ' The drive returned is the same GitHub drive object that all other operations
            ' delegate to.
            Return GitHub
        End Get
    End Property
End Class

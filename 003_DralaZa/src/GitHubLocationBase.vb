Imports ValmeZo
Imports Sydadex.Sql

Public MustInherit Class GitHubLocationBase
    Implements IRelativePathLocation

    ''' <summary>
    ''' Leaves GitHub and Path unset, so both must be assigned before Localizator, Exists or
    ''' ParentDirectory run, since each reads GitHub.
    ''' </summary>
    Sub New()

    End Sub

    Sub New(git As GitHubDrive, path As String)
        Me.GitHub = git
        ' Repository content paths are relative to the root, so a leading slash is removed.
        Me.Path = path.TrimStartingSlash()
    End Sub

    ReadOnly Property Localizator As String Implements ILocation.Localizator
        Get
            ' Joins the drive's FilesUri with the root-relative Path to form this location's full
            ' URL string.
            Return GitHub.FilesUri.CombineUrl(Me.Path).ToString()
        End Get
    End Property

    Public Function Exists() As Boolean Implements ILocation.Exists
        ' The drive decides whether the location exists and receives this location itself.
        Return GitHub.TryExists(Me)
    End Function

    Function ParentDirectory() As IDirectoryLocation Implements ILocation.ParentDirectory
        ' The parent is looked up through the same drive instance.
        Return Me.GetParentDirectory(GitHub)
    End Function

    Public MustOverride Sub Delete() Implements ILocation.Delete

    Public Property GitHub As GitHubDrive

    Public Property Path As String Implements IRelativePathLocation.Path

End Class

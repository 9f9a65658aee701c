''' <summary>
''' A drive backed by a GitHub repository, identified by its owner, repository name and branch.
''' </summary>
<Sql.SDL("GITHUB DRIVE")>
Public Interface IGitHubDrive
    Inherits IDrive

    Property RepositoryName As String
    Property RepositoryOwner As String
    Property Branch As String
End Interface

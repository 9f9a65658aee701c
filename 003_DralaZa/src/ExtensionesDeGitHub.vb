Imports System.Runtime.CompilerServices
Imports ValmeZo
Imports Sydadex.Sql

Public Module ExtensionesDeGitHub

    ''' <summary>
    ''' A new Octokit client of the configured GitHub API address, signed in with the token of the
    ''' credentials (anonymous without them).
    ''' </summary>
    <Extension()>
    Public Function CreateNewClient(header As Octokit.ProductHeaderValue, Optional credentials As IDriveCredentials = Nothing) As Octokit.GitHubClient
        Dim client As New Octokit.GitHubClient(header, RemoteServicesSettings.GitHubApiUrl)
        Dim token = TryCast(credentials, IGitHubToken)?.Token
        If Not String.IsNullOrEmpty(token) Then client.Credentials = New Octokit.Credentials(token)
        Return client
    End Function

    ''' <summary>
    ''' The path of a repository entry as AccessiblePath reads it: a folder ends in "/".
    ''' </summary>
    <Extension()>
    Public Function UsablePath(content As Octokit.RepositoryContent) As String
        If content.Type = Octokit.ContentType.Dir Then Return content.Path.TrimEnd("/"c) & "/"
        Return content.Path
    End Function

End Module

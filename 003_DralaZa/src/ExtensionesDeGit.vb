Imports System.Runtime.CompilerServices
Imports LibGit2Sharp
Imports ValmeZo
Imports Sydadex.Sql

Public Module ExtensionesDeGit

    ''' <summary>
    ''' Tags the HEAD of the repository holding dir and pushes the tag to its origin.
    ''' </summary>
    <Extension()>
    Public Sub ApplyAndPushGitTag(dir As IO.DirectoryInfo, tagName As String, credentials As IGitHubToken)
        Using git As New GitDirectory(If(dir.GitDirectory, dir))
            git.ApplyAndPushGitTag(tagName, credentials.ToGitHubToken)
        End Using
    End Sub

    ''' <summary>
    ''' Stages every change of the repository holding dir.
    ''' </summary>
    <Extension()>
    Public Sub StageAll(dir As IO.DirectoryInfo)
        Using git As New GitDirectory(If(dir.GitDirectory, dir))
            git.StageAll()
        End Using
    End Sub

    ''' <summary>
    ''' Commits what is staged in the repository holding dir (throws when nothing is).
    ''' </summary>
    <Extension()>
    Public Sub Commit(dir As IO.DirectoryInfo, message As String)
        Using git As New GitDirectory(If(dir.GitDirectory, dir))
            git.Commit(message)
        End Using
    End Sub

    ''' <summary>
    ''' The token as this project's GitHubToken (another implementation is copied; Nothing stays
    ''' Nothing).
    ''' </summary>
    <Extension()>
    Public Function ToGitHubToken(token As IGitHubToken) As GitHubToken
        If token Is Nothing OrElse TypeOf token Is GitHubToken Then Return DirectCast(token, GitHubToken)
        Return New GitHubToken(token.Token) With {.Name = token.Name}
    End Function

    ''' <summary>
    ''' Pull options that fetch with the token (GitHub takes a token as the user name of HTTPS
    ''' basic authentication); without a token the remote is reached without credentials.
    ''' </summary>
    <Extension()>
    Public Function PullOptions(token As IGitHubToken) As LibGit2Sharp.PullOptions
        Return New LibGit2Sharp.PullOptions With {.FetchOptions = New FetchOptions With {.CredentialsProvider = CredentialsProvider(token)}}
    End Function

    ''' <summary>
    ''' Push options that authenticate with the token, like PullOptions.
    ''' </summary>
    <Extension()>
    Public Function PushOptions(token As IGitHubToken) As LibGit2Sharp.PushOptions
        Return New LibGit2Sharp.PushOptions With {.CredentialsProvider = CredentialsProvider(token)}
    End Function

    Private Function CredentialsProvider(token As IGitHubToken) As Handlers.CredentialsHandler
        Dim secret = token?.Token
        If String.IsNullOrEmpty(secret) Then Return Nothing
        Return Function(url, user, types) New UsernamePasswordCredentials With {.Username = secret, .Password = String.Empty}
    End Function

End Module

' Synchronous wrapper over Octokit's GitHubClient. Every constructor targets the API URL from
' RemoteServicesSettings with the "Sydadex" product header, and two of them also attach
' credentials. Each call blocks on the Octokit task through .Result, so failures reach callers as
' AggregateException; GetIssue is the exception, because it unwraps them. Username makes a live
' API call on every read, and GetGists relies on it.
Imports Sydadex.Sql
Imports Octokit

Public Class GitHubClient
    Public ReadOnly Client As Octokit.GitHubClient

    Public Sub New()
        Client = New Octokit.GitHubClient(New ProductHeaderValue("Sydadex"), RemoteServicesSettings.GitHubApiUrl)
    End Sub

    Public Sub New(credentials As Octokit.Credentials)
        Client = New Octokit.GitHubClient(New ProductHeaderValue("Sydadex"), RemoteServicesSettings.GitHubApiUrl)
        Client.Credentials = credentials
    End Sub

    Public Sub New(token As String)
        ' A bare token becomes token-based Octokit credentials through the credentials
        ' constructor.
        Me.New(New Octokit.Credentials(token))
    End Sub

    Public Function GetIssues(owner As String, repoName As String) As IReadOnlyList(Of Octokit.Issue)
        ' All open and closed issues are requested, ordered by last update in the API's default
        ' direction.
        Dim req As New RepositoryIssueRequest() With
            {.State = ItemStateFilter.All, .SortProperty = IssueSort.Updated}
        Return Client.Issue.GetAllForRepository(owner, repoName, req).Result
    End Function

    Public Function GetLastIssues(repo As Octokit.Repository, number As Integer) As IReadOnlyList(Of Octokit.Issue)
        Dim req As New RepositoryIssueRequest() With {.State = ItemStateFilter.All, .SortProperty = IssueSort.Updated, .SortDirection = SortDirection.Descending}
        ' One page of size number is requested, newest update first, so at most number issues come
        ' back. For example, 5 returns up to the five most recently updated issues.
        Dim options As New ApiOptions With {.PageSize = number, .PageCount = 1}
        Return Client.Issue.GetAllForRepository(repo.Id, req, options).Result
    End Function

    Public Function GetLastIssueNumber(repo As Octokit.Repository) As Integer
        Dim req As New RepositoryIssueRequest() With
                                {.State = ItemStateFilter.All, .SortProperty = IssueSort.Created, .SortDirection = SortDirection.Descending}
        Dim lastIssue As Issue = Client.Issue.GetAllForRepository(repo.Id, req).Result.FirstOrDefault
        If lastIssue Is Nothing Then
            Return 0
        Else
            Return lastIssue.Number
        End If
    End Function

    Public Function CreateIssue(owner As String, name As String, newIssue As NewIssue) As Issue
        Return Client.Issue.Create(owner, name, newIssue).Result
    End Function

    Public Function CreateGist(newGist As NewGist) As Gist
        Return Client.Gist.Create(newGist).Result
    End Function

    Public Function UpdateGist(gistId As String, gistUpdate As GistUpdate) As Gist
        Return Client.Gist.Edit(gistId, gistUpdate).Result
    End Function

    Public ReadOnly Property Username() As String
        Get
            ' This needs authenticated credentials, and it calls the API on every read.
            Return Client.User.Current().Result.Login
        End Get
    End Property

    Public Function GetGists() As IEnumerable(Of Gist)
        Return Client.Gist.GetAllForUser(Username).Result
    End Function

    Public Function GetGistById(id As String) As Gist
        Return Client.Gist.Get(id).Result
    End Function

    Public Function GetRepositories() As IEnumerable(Of Repository)
        Return Client.Repository.GetAllForCurrent().Result
    End Function

    Public Function GetRepository(owner As String, name As String) As Repository
        Return Client.Repository.Get(owner, name).Result
    End Function

    Public Function GetIssue(repo As Octokit.Repository, issueNumber As Integer) As Octokit.Issue
        Try
            Return Client.Issue.Get(repo.Id, issueNumber).Result
        Catch aex As AggregateException
            ' A missing issue gives Nothing. Any other failure is rethrown as the exception that
            ' RelevantException picks out of the aggregate.
            If TypeOf aex.RelevantException Is Octokit.NotFoundException Then Return Nothing
            Throw aex.RelevantException
        End Try
    End Function
End Class

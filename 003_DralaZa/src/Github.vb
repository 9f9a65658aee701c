' Builds an issue with the given title and body, adds the assignee only when one is set and adds
' every label (a null list adds none), creates it in the owner's repository and returns its web
' address.
Imports Octokit
Imports ValmeZo
Imports Sydadex.Sql

Public Class Github
    Implements IGithub
    Implements IStatic

    Private Function CreateGithubIssue(def As GithubCreateIssue, title As String, body As String) As Uri Implements IGithub.CreateGithubIssue
        Dim client = New GitHubClient(def.Token)

        Dim issue = New NewIssue(title) With {.Body = body}


        If def.Assignee IsNot Nothing Then
            issue.Assignees.Add(def.Assignee)
        End If

        For Each label In def.Labels.EmptyIfNull
            issue.Labels.Add(label)
        Next


        Return client.CreateIssue(def.Owner, def.RepositoryName, issue).HtmlUrl.ToUri()
    End Function
End Class

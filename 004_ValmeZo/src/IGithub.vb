''' <summary>
''' Creates a GitHub issue from a definition, a title and a body, and returns the issue's Uri.
''' </summary>
Public Interface IGithub
    Function CreateGithubIssue(def As GithubCreateIssue, title As String, body As String) As Uri
End Interface

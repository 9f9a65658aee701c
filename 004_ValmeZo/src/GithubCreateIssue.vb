''' <summary>
''' Settings for creating a GitHub issue: repository owner and name, token, labels and assignee.
''' </summary>
<Sql.Sdl("CREATE ISSUE"), Sql.Category("Ejecución")>
Public Class GithubCreateIssue
    Public Property Owner As String
    Public Property Token As String
    Public Property RepositoryName As String
    Public Property Labels As IEnumerable(Of String)
    Public Property Assignee As String
End Class

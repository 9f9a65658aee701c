' Describes a user's task in a project, with a timesheet key, a creation time and an optional
' closing time.
Imports ValmeZo
Namespace Global.Sydadex.API.Calendas
Public Class PomodoroTask
    Public Property Key As String
    Public Property Task As String
    Public Property [User] As String
    Public Property ProjectKey As String


    Public Property TimeSheetKey As String

    Public Property CreationDate As DateTimeOffset
    Public Property ClosingDate As Nullable(Of DateTimeOffset)
End Class
End Namespace

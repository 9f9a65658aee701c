' Links a span of time to a pomodoro and a task by their keys, and only the end time is required.
Imports ValmeZo
Namespace Global.Sydadex.API.Calendas
Public Class PomodoroDedication
    Public Property Key As String
    Public Property PomodoroKey As String


    Public Property TaskKey As String
    Public Property StartDate As Nullable(Of DateTimeOffset)
    Public Property EndDate As DateTimeOffset
End Class
End Namespace

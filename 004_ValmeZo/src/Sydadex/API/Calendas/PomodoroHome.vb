' Bundles the data for a user's pomodoro home view: the current pomodoro, the open tasks, the user
' details and the projects.
Imports ValmeZo
Imports System.Collections.Generic

Namespace Global.Sydadex.API.Calendas
Public Class PomodoroHome

    Public Property Current As Pomodoro

    Public Property OpenTasks As IEnumerable(Of PomodoroTask)
    Public Property User As UserData

    Public Property Projects As IEnumerable(Of PomodoroHome_Projects)



End Class
End Namespace

' Describes a deployment event by its name and start time.
Imports System.ComponentModel

Imports Sydadex.Sql
Imports ValmeZo

Public Interface IDeployEvent

    Property StartTime As Date
    ReadOnly Property EventName As String

End Interface

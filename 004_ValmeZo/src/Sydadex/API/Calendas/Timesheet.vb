' Represents one timesheet row: a worker's dedication to a project on a date, with a description.
Imports ValmeZo
Namespace Global.Sydadex.API.Calendas
Public Class Timesheet
    Public Property Key As String
    Public Property [Date] As Date
    Public Property ProjectId As String
    Public Property Worker As String
    Public Property Description As String

    Public Property Dedication As Decimal


End Class

End Namespace

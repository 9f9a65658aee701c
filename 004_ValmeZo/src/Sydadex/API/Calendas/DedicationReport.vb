' Holds a user's dedication report as a data tree: the report has projects, each project has
' tasks, and each task has individual dedication entries, with a separate per-date list. Every
' level stores its own Hours, and nothing here computes or checks these values against each other.
Imports ValmeZo
Imports System.Collections.Generic
Imports System.Text.Json.Serialization
Imports System.Xml.Serialization

Namespace Global.Sydadex.API.Calendas
Public Class DedicationReport
    Public Property UserName As String
    Public Property Hours As Decimal

    Public Property Projects As IEnumerable(Of DedicationReport_Projects)

    Public Property Dates As IEnumerable(Of DedicationReport_Dates)
End Class
''' <summary>
''' One row per date with the hours on that day; duplicate dates are not prevented here.
''' </summary>
Public Class DedicationReport_Dates
    Public Property [Date] As Date
    Public Property Hours As Decimal
End Class
Public Class DedicationReport_Projects
    Public Property Key As String
    Public Property Name As String
    Public Property ShortName As String
    Public Property Owner As String

    Public Property Hours As Decimal
    Public Property Tasks As IEnumerable(Of DedicationReport_Projects_Tasks)
End Class

Public Class DedicationReport_Projects_Tasks
    Public Property Key As String

    Public Property Task As String

    Public Property TimeSheetKey As String

    Public Property CreationDate As DateTimeOffset

    Public Property ClosingDate As Nullable(Of DateTimeOffset)

    Public Property Hours As Decimal

    Public Property Dedication As IEnumerable(Of DedicationReport_Projects_Tasks_Dedication)
End Class

Public Class DedicationReport_Projects_Tasks_Dedication
    Public Property Key As String

    Public Property Pomodoro As String
    ''' <summary>
    ''' StartDate can be null while EndDate is always set, so readers must handle entries with only
    ''' an end time.
    ''' </summary>
    Public Property StartDate As Nullable(Of DateTimeOffset)
    Public Property EndDate As DateTimeOffset
    Public Property Hours As Decimal
End Class
End Namespace

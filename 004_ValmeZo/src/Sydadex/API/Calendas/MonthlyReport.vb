' Groups one report into a single object: event entries, per-date tallies, one month tally and
' timesheet rows. The per-date and month classes share the same count fields but are keyed
' differently, by a Date versus a String. No member computes anything, so the counts and
' percentages hold whatever values the filling code set.
Imports ValmeZo
Namespace Global.Sydadex.API.Calendas
Public Class MonthlyReport
    ''' <summary>
    ''' IEnumerable allows only iteration, and a collection left unset stays Nothing rather than
    ''' empty.
    ''' </summary>
    Public Property Events As IEnumerable(Of MonthlyReport_Events)
    Public Property Dates As IEnumerable(Of MonthlyReport_Dates)
    Public Property Month As MonthlyReport_Month
    Public Property Timesheet As IEnumerable(Of MonthlyReport_Timesheet)
End Class
Public Class MonthlyReport_Timesheet
    Public Property Key As String
    ''' <summary>
    ''' Date and Error are Visual Basic keywords, so these property names must be bracketed.
    ''' </summary>
    Public Property [Date] As Date
    Public Property ProjectId As String
    Public Property Worker As String
    ''' <summary>
    ''' Nullable, unlike the Integer counts elsewhere, so a row can exist without a value.
    ''' </summary>
    Public Property Dedication As Decimal?
End Class
Public Class MonthlyReport_Month
    Public Property EventMonth As String
    Public Property Count As Integer
    Public Property Correct As Integer
    Public Property [Error] As Integer
    Public Property PctCorrect As Decimal?
End Class
Public Class MonthlyReport_Dates
    Public Property EventDate As Date
    Public Property Count As Integer
    Public Property Correct As Integer
    Public Property [Error] As Integer
    Public Property PctCorrect As Decimal?
End Class
Public Class MonthlyReport_Events
    Public Property Id As String
    Public Property TimeZone As String
    Public Property Name As String
    Public Property StartDate As DateTimeOffset?
    Public Property EndDate As DateTimeOffset?
    Public Property Status As String
    Public Property Duration As Decimal?
    Public Property IssueUrl As String
End Class
End Namespace

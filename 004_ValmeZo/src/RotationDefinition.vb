' Decides which dated backups to keep and which to purge. It keeps the newest Daily dates, plus
' the newest Weekly Sundays and the newest Monthly first-of-month dates, and every other date is
' purged, oldest first.
Imports Sydadex.Sql

<SDL("ROTATION")>
Public Class RotationDefinition
    Property Daily As Integer = 10
    Property Weekly As Integer = 0
    Property Monthly As Integer = 0
    Private ReadOnly KeepDayOfWeek As DayOfWeek = DayOfWeek.Sunday
    Private ReadOnly KeepDayNumber As Integer = 1

    Public Sub New()

    End Sub

    Public Sub New(days As Integer)
        Me.Daily = days
        Me.Weekly = 0
        Me.Monthly = 0
    End Sub
    Friend Function GetDatesToKeep(allDates As IEnumerable(Of Date)) As IEnumerable(Of Date)
        ' Take(0) keeps nothing. For example, with 12 consecutive days and the defaults (10, 0,
        ' 0), the newest 10 are kept and the oldest 2 are purged.
        Dim dailyKeep = allDates.OrderByDescending(Function(d) d).Take(Daily).ToList
        Dim weeklyKeep = allDates.Where(Function(d) d.DayOfWeek = KeepDayOfWeek).OrderByDescending(Function(d) d).Take(Weekly).ToList
        Dim monthlyKeep = allDates.Where(Function(d) d.Day = KeepDayNumber).OrderByDescending(Function(d) d).Take(Monthly).ToList
        dailyKeep.AddRange(weeklyKeep)
        dailyKeep.AddRange(monthlyKeep)
        ' A date picked by more than one rule is kept only once.
        Return dailyKeep.Distinct.OrderByDescending(Function(d) d).ToList
    End Function

    Friend Function GetDatesToPurge(allDates As IEnumerable(Of Date)) As IEnumerable(Of Date)
        Return allDates.Except(GetDatesToKeep(allDates)).OrderBy(Function(d) d).Select(Function(d) d).ToList
    End Function

End Class

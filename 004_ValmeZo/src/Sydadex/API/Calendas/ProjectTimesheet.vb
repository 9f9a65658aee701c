' Groups timesheet entries by month. Each month holds a number, a name, a dedication value and its
' item rows.
Imports ValmeZo
Imports System.Collections.Generic

Namespace Global.Sydadex.API.Calendas
Public Class ProjectTimesheet

    Public Property Months As IEnumerable(Of ProjectTimesheet_Months)
End Class



Public Class ProjectTimesheet_Months

    ''' <summary>
    ''' MonthNumber is a string, so any ordering by it compares text and not numbers.
    ''' </summary>
    Public Property MonthNumber As String
    Public Property Month As String
    ''' <summary>
    ''' This value is stored and not computed from Items, so it can differ from their sum.
    ''' </summary>
    Public Property Dedication As Decimal
    Public Property Items As IEnumerable(Of ProjectTimesheet_Months_Items)

End Class

Public Class ProjectTimesheet_Months_Items
    Public Property Key As String
    Public Property [Date] As Date
    Public Property ProjectId As String
    Public Property Worker As String
    Public Property Dedication As Decimal
    Public Property Description As String

End Class
End Namespace

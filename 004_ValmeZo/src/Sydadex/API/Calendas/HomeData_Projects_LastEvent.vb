Imports ValmeZo
Namespace Global.Sydadex.API.Calendas
''' <summary>
''' Summary of the last event of a home-page project; ProjectData_LastEvents holds the detailed
''' record of the same event.
''' </summary>
Public Class HomeData_Projects_LastEvent
    Public Property Id As String
    Public Property Name As String
    Public Property StartDate As DateTimeOffset?
    Public Property EndDate As DateTimeOffset?
    Public Property Status As String
End Class
End Namespace

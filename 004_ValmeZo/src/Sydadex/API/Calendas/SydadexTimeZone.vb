Imports ValmeZo
Namespace Global.Sydadex.API.Calendas
''' <summary>
''' A time zone offered by Calendas: its IANA code and the name shown for it.
''' </summary>
Public Class SydadexTimeZone
    Public Property Id As String
    Public Property Name As String
End Class
End Namespace

' Holds one follow relationship as two unchecked strings.
Imports ValmeZo
Namespace Global.Sydadex.API.Calendas
Public Class Follower
    Public Property Follower As String
    Public Property Following As String
End Class
End Namespace

Imports ValmeZo
Namespace Global.Sydadex.API.Calendas
''' <summary>
''' The user a Calendas token belongs to.
''' </summary>
Public Class UserByToken
    Public Property Username As String
    Public Property Name As String
    Public Property Mail As String
End Class
End Namespace

Imports ValmeZo
Namespace Global.Sydadex.API.Calendas
''' <summary>
''' The project a Calendas project token belongs to.
''' </summary>
Public Class ProjectByToken
    Public Property Id As String
    Public Property Code As String
    Public Property Name As String
    Public Property OwnerId As String
End Class
End Namespace

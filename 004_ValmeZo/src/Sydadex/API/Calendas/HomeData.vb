Imports ValmeZo
Namespace Global.Sydadex.API.Calendas
''' <summary>
''' The user's home page of Calendas: the projects the user owns or follows. Projects is Nothing
''' when the server sent none.
''' </summary>
Public Class HomeData
    Public Property Projects As IEnumerable(Of HomeData_Projects)
End Class
End Namespace

' Exception carrying a caller-supplied message, passed unchanged to the base class.
Imports Sydadex.Sql
Public Class DeleteRecentPetitionException
    Inherits SydadexException
    Public Sub New(messsage As String)
        MyBase.New(messsage)

    End Sub

End Class

' Wraps an existing exception, passing False as the base's second argument.
Imports Sydadex.Sql
Public Class UserAcceptedException
    Inherits SydadexException

    Public Sub New(ex As Exception)
        MyBase.New(ex, False)
    End Sub
End Class

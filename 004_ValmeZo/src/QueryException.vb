Imports Sydadex.Sql

''' <summary>
''' A query or a database operation that cannot run as asked (missing settings, bad request).
''' </summary>
Public Class QueryException
    Inherits SydadexException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class

' Internal exception for a failure while running the given path, keeping the cause as the inner
' exception.
Imports Sydadex.Sql
Friend Class ExecutingVerbException
    Inherits SydadexException

    Public Sub New(path As String, innerException As Exception)
        MyBase.New(String.Format(Language.Literals.AProblemHasOccurredExecutingParameter, path), innerException, False)
    End Sub

End Class

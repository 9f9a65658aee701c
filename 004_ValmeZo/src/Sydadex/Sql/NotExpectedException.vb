Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' A situation the code does not expect to reach: a fault of the program rather than of the
    ''' user's data.
    ''' </summary>
    Public Class NotExpectedException
        Inherits SydadexException

        Public Sub New()
            MyBase.New(ValmeZo.Language.Literals.UnexpectedSituation)
        End Sub

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException, True)
        End Sub

    End Class

End Namespace

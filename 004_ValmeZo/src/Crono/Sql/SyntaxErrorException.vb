Namespace Global.Crono.Sql
    ''' <summary>
    ''' The old name of Sydadex.Sql.SyntaxErrorException: the parser throws this one, so both
    ''' names catch it.
    ''' </summary>
    Public Class SyntaxErrorException
        Inherits Sydadex.Sql.SyntaxErrorException

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, location As Sydadex.Sql.Location)
            MyBase.New(message, location)
        End Sub
    End Class
End Namespace

Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' A script or an expression that does not follow the language; Location tells where.
    ''' </summary>
    Public Class SyntaxErrorException
        Inherits SydadexException

        Public ReadOnly Property Location As Location

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, location As Location)
            MyBase.New($"{message} {location}")
            Me.Location = location
        End Sub
    End Class
End Namespace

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
            MyBase.New(message)
            Me.Location = location
        End Sub

        ''' <summary>The message with where the error is, as Location tells it now (a file's lines counted from its top).</summary>
        Public Overrides ReadOnly Property Message As String
            Get
                Return If(Location Is Nothing, MyBase.Message, $"{MyBase.Message} {Location}")
            End Get
        End Property
    End Class
End Namespace

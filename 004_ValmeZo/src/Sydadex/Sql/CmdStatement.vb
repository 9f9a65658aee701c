Namespace Global.Sydadex.Sql
    ''' <summary>CMD program arguments: starts a program.</summary>
    Public Class CmdStatement
        Inherits CommandStatement

        ''' <summary>The words after the program.</summary>
        Public Shadows ReadOnly Property Arguments As IEnumerable(Of String)
            Get
                Return MyBase.Arguments.Skip(1).ToList
            End Get
        End Property
    End Class
End Namespace

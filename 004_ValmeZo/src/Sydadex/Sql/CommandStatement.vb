Namespace Global.Sydadex.Sql
    ''' <summary>RUN file / CMD program arguments: runs outside the database, so no T-SQL.</summary>
    Public MustInherit Class CommandStatement
        Inherits ScriptNode

        Public ReadOnly Property Arguments As New List(Of String)

        Public ReadOnly Property FileName As String
            Get
                Return Arguments.FirstOrDefault
            End Get
        End Property

        Public Overrides Function Transpile(context As Object) As IEnumerable(Of String)
            Return {}
        End Function
    End Class
End Namespace

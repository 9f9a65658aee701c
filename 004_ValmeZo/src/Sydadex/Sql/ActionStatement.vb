Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' An engine action written in its SDL form inside a script (BULK EXCEL ..., ACTION SEND MAIL
    ''' ...). It runs through the engine, so it has no T-SQL.
    ''' </summary>
    Public Class ActionStatement
        Inherits ScriptNode

        ''' <summary>The SDL text of the action (without the ACTION word).</summary>
        Public ReadOnly Property Sdl As String
            Get
                Dim t = Text.Trim
                If t.StartsWith("ACTION", StringComparison.OrdinalIgnoreCase) AndAlso t.Length > 6 AndAlso Char.IsWhiteSpace(t(6)) Then t = t.Substring(7).Trim
                Return t
            End Get
        End Property

        Public Overrides Function Transpile(context As Object) As IEnumerable(Of String)
            Return {}
        End Function
    End Class
End Namespace

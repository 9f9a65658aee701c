Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' The "no value" marker of evaluations (an expression that could not be evaluated), apart
    ''' from Nothing and DBNull; one shared instance compared by reference.
    ''' </summary>
    Public NotInheritable Class Undefined
        Public Shared ReadOnly Value As New Undefined
        Private Sub New()
        End Sub
        Public Overrides Function ToString() As String
            Return String.Empty
        End Function
    End Class
End Namespace

Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' The "every value" marker of filters: one shared instance compared by reference.
    ''' </summary>
    Public NotInheritable Class SelectAll
        Public Shared ReadOnly Value As New SelectAll
        Private Sub New()
        End Sub
        Public Overrides Function ToString() As String
            Return "[ALL]"
        End Function
    End Class
End Namespace

Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' A text substitution applied to a script before it is parsed (Key, e.g. @@TABLENAME, is
    ''' replaced by Value).
    ''' </summary>
    Public Class Replacement
        Implements IReplacement

        Public Property Key As String Implements IReplacement.Key
        Public Property Value As String Implements IReplacement.Value

        Public Sub New()
        End Sub

        Public Sub New(key As String, value As String)
            Me.Key = key
            Me.Value = value
        End Sub

        Public ReadOnly Property IsValid As Boolean
            Get
                ' A Key that is Nothing, empty or whitespace makes the replacement do nothing.
                Return Not String.IsNullOrWhiteSpace(Key)
            End Get
        End Property

        Public Function Apply(text As String) As String
            ' A Nothing text or an invalid Key returns the text unchanged.
            If text Is Nothing OrElse Not IsValid Then Return text
            ' Key is escaped so it matches literally and case-insensitively; each "$" in Value is
            ' doubled so Regex.Replace writes it as is, e.g. Value "Cost$1" inserts "Cost$1" and
            ' not a group. A Nothing Value deletes every match.
            Return System.Text.RegularExpressions.Regex.Replace(text, System.Text.RegularExpressions.Regex.Escape(Key), (If(Value, String.Empty)).Replace("$", "$$"), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        End Function

        Public Overrides Function ToString() As String
            Return $"{Key}={Value}"
        End Function
    End Class
End Namespace

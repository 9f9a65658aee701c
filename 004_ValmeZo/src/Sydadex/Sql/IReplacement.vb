Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' A text substitution of an environment: Key (e.g. @@DATABASE) is written as Value in the
    ''' scripts before they are parsed.
    ''' </summary>
    Public Interface IReplacement
        Property Key As String
        Property Value As String
    End Interface
End Namespace

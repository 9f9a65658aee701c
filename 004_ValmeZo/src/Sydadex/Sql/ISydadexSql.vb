Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' An object that can be written back as SydadexSql text.
    ''' </summary>
    Public Interface ISydadexSql
        Function SydadexSql() As String
    End Interface
End Namespace

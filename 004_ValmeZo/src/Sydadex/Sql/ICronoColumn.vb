Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Old name of ISydadexColumn.
    ''' </summary>
    Public Interface ICronoColumn
        Inherits ISydadexColumn
    End Interface
End Namespace

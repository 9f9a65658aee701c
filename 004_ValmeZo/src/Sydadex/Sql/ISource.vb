Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Where a bulk importation reads from: a data source (a connection) or a catalog definition
    ''' (its queries). The bulk action's table models name their source by Name.
    ''' </summary>
    Public Interface ISource
        Property Name As String
    End Interface
End Namespace

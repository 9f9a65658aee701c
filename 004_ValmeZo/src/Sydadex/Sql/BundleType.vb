Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Role of a column in a bundled (grouped) query.
    ''' </summary>
    Public Enum BundleType
        None
        NoBundled
        Value
        Aggregate
        AggregateCommand
        Calculate
        [Function]
        Ignore
        Remove
        Hide
        Groupper
        StartGroup
        EndGroup
        Extra
    End Enum
End Namespace

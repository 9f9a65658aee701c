Namespace Global.Sydadex.Sql
    ''' <summary>The NULL / NOT NULL written for a column.</summary>
    Public Interface INullNotNullConstraint
        ReadOnly Property IsNotNull As Boolean
    End Interface
End Namespace

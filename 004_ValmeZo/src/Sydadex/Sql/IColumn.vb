Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Column of a table as the database schema describes it.
    ''' </summary>
    Public Interface IColumn
        ''' <summary>
        ''' Most members are functions rather than properties; only ForeignKey,
        ''' NullNotNullConstraint and CollationName are read-only properties.
        ''' </summary>
        Function Name() As String
        Function ColumnDataType() As String
        Function IsPK() As Boolean
        Function IsFK() As Boolean
        Function IsNotNull() As Boolean
        Function IsUnique() As Boolean
        Function IsNonUnique() As Boolean
        Function IsClustered() As Boolean
        Function DefaultValue() As String
        ''' <summary>
        ''' The computed column's definition comes back as an IExpression, not as SQL text.
        ''' </summary>
        Function ComputedExpression() As IExpression
        Function BkMark() As Boolean
        ''' <summary>
        ''' Gives the IForeignConstraint whose SydadexSQL produces the column-level REFERENCES
        ''' clause.
        ''' </summary>
        ReadOnly Property ForeignKey As IForeignConstraint
        ReadOnly Property NullNotNullConstraint As INullNotNullConstraint
        ReadOnly Property CollationName As String
    End Interface
End Namespace

Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Column of the select list of a Sydadex SQL query. ICronoColumn is its old name: a column
    ''' class implements ICronoColumn, and so is reached under both names.
    ''' </summary>
    Public Interface ISydadexColumn
        Property [Alias] As String
        Property Expression As IExpression
        Property IsCalculated As Boolean
        Property Formato As String
    End Interface
End Namespace

Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Project settings the LOAD statements follow: audit column names and their values.
    ''' </summary>
    Public Interface IEtlOptions
        Property InsertedDateColumnName As String
        Property UpdatedDateColumnName As String
        Property DeletedDateColumnName As String
        Property StartDateColumnName As String
        Property EndDateColumnName As String
        Property DefaultEndDate As Date
        Property CurrentDateExpression As IExpression
    End Interface
End Namespace

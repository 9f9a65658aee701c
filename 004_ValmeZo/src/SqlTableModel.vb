''' <summary>
''' A bulk table read from a Sydadex SQL query on a data source.
''' </summary>
<Sql.SDL("SQL TABLE")>
Public Class SqlTableModel
    Inherits TableModel

    Public Property SydadexSql As String

    Public Overrides ReadOnly Property Identifier As IIdentifier
        Get
            Return TargetTableName?.ToIdentifier
        End Get
    End Property

    ''' <summary>
    ''' The query with the engine's replacements applied, transpiled for the engine's (the source's) dialect.
    ''' </summary>
    Public Overrides Function SourceSql(engine As EngineContext) As String
        If engine Is Nothing Then Return SydadexSql
        Return SydadexSql.ApplyReplacements(engine).Transpile(engine).Single
    End Function

End Class

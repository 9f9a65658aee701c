''' <summary>
''' A bulk table read from a query of a catalog (the source is a catalog definition). The query's
''' Catalog is set from the source before it is read.
''' </summary>
<Sql.SDL("QUERY TABLE")>
Public Class QueryTableModel
    Inherits TableModel

    Public Property Query As Query

    Public Overrides ReadOnly Property Identifier As IIdentifier
        Get
            Return If(TargetTableName, Query?.Name)?.ToIdentifier
        End Get
    End Property

    ''' <summary>
    ''' The query transpiled through its catalog.
    ''' </summary>
    Public Overrides Function SourceSql(engine As EngineContext) As String
        Return Query.Catalog.TranspileSingle(Query.SydadexSql)
    End Function

    Public Overrides Function GetSydadexSql() As String
        Return Query.SydadexSql
    End Function

    ''' <summary>
    ''' The query's own columns, named by their aliases.
    ''' </summary>
    Public Overrides Function SourceColumns(engine As EngineContext, ds As IDataSource) As IEnumerable(Of ICommonTableColumn)
        Return Query.Columns.EmptyIfNull.Select(Function(c) DirectCast(New CommonTableColumn With {.Name = c.Alias}, ICommonTableColumn)).ToList
    End Function

    Public Overrides Sub UpdateColumnsFromSource(bulk As BulkAction)
        If Query.Catalog Is Nothing Then Query.Catalog = bulk.GetCatalog(Me)
        MyBase.UpdateColumnsFromSource(bulk)
    End Sub

End Class

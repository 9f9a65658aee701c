''' <summary>
''' A bulk table read whole from a table of a data source.
''' </summary>
<Sql.SDL("NAME TABLE")>
Public Class NameTableModel
    Inherits TableModel

    ''' <summary>
    ''' Name (schema.table) of the table in the source.
    ''' </summary>
    Public Property TableName As String

    Public Overrides ReadOnly Property Identifier As IIdentifier
        Get
            Return TableName?.ToIdentifier
        End Get
    End Property

    Public Overrides Function SourceSql(engine As EngineContext) As String
        Return ExtensionesDeIForeignKey.SelectAllSql(Identifier)
    End Function

    ''' <summary>
    ''' The columns the source's catalog describes for the table; a table the catalog does not
    ''' know falls back to the columns of its rows.
    ''' </summary>
    Public Overrides Function SourceColumns(engine As EngineContext, ds As IDataSource) As IEnumerable(Of ICommonTableColumn)
        Dim info = ds.GetTableInfo(Identifier)
        If info IsNot Nothing AndAlso info.Columns.IsNotNullOrEmpty Then Return info.Columns.Cast(Of ICommonTableColumn).ToList
        Return MyBase.SourceColumns(engine, ds)
    End Function

End Class

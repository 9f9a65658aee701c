''' <summary>
''' A table of a bulk importation: read from one of the bulk's sources (SourceName) and loaded into
''' TargetTableName of the bulk's target schema. Columns and Joins feed the data model diagram.
''' </summary>
Public MustInherit Class TableModel
    Implements ITableModel

    ''' <summary>
    ''' Name of the bulk source (ISource.Name) the data is read from.
    ''' </summary>
    Public Property SourceName As String

    ''' <summary>
    ''' Name of the table in the target (HUB) schema.
    ''' </summary>
    Public Property TargetTableName As String

    Public Property Columns As IEnumerable(Of ICommonTableColumn) Implements ITableModel.Columns

    Public Property Joins As List(Of JoinModel)

    Private ReadOnly Property ITableModel_Joins As IEnumerable(Of IJoinModel) Implements ITableModel.Joins
        Get
            Return Joins
        End Get
    End Property

    ''' <summary>
    ''' The name the table is known by in the diagram and in its source.
    ''' </summary>
    <NoSerialize>
    Public MustOverride ReadOnly Property Identifier As IIdentifier Implements ITableModel.Identifier

    ''' <summary>
    ''' The SQL (for the source's connection) that reads the table's rows.
    ''' </summary>
    Public MustOverride Function SourceSql(engine As EngineContext) As String

    ''' <summary>
    ''' The Sydadex SQL that reads the table, before the engine's replacements.
    ''' </summary>
    Public Overridable Function GetSydadexSql() As String
        Return SourceSql(Nothing)
    End Function

    ''' <summary>
    ''' Names of the columns marked as primary key.
    ''' </summary>
    Public Function PrimaryKeys() As IEnumerable(Of String)
        Return Columns.EmptyIfNull.Where(Function(c) c.IsPk).Select(Function(c) c.Name).ToList
    End Function

    ''' <summary>
    ''' Reads the rows of the table from its source.
    ''' </summary>
    Public Overridable Function ReadData(ds As IDataSource, engine As EngineContext) As DataTable
        Dim dt = ds.ExecuteQuery(SourceSql(engine))
        dt.TableName = TargetTableName
        Return dt
    End Function

    ''' <summary>
    ''' Replaces Columns with the columns the source reports for this table. Errors (missing table,
    ''' invalid SQL, no connection) reach the caller.
    ''' </summary>
    Public Overridable Sub UpdateColumnsFromSource(bulk As BulkAction)
        Dim ds = bulk.GetDataSource(Me)
        Columns = SourceColumns(bulk.GetEngineContext(Me), ds)
    End Sub

    ''' <summary>
    ''' The columns of the result of SourceSql on the source, as diagram columns.
    ''' </summary>
    Public Overridable Function SourceColumns(engine As EngineContext, ds As IDataSource) As IEnumerable(Of ICommonTableColumn)
        Return ds.GetSchemaColumns(SourceSql(engine)).Select(Function(c) DirectCast(New CommonTableColumn With {
                                                                .Name = c.Name,
                                                                .DataType = c.ColumnDataType,
                                                                .IsNullable = Not c.IsNotNull}, ICommonTableColumn)).ToList
    End Function

    Public Overrides Function ToString() As String
        Return If(TargetTableName, Identifier?.FullName)
    End Function

End Class

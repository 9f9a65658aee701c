Imports System.Collections.Concurrent

''' <summary>
''' An importation job designed on the data model diagram: each table model is read from one of the
''' Sources (a connection, or a catalog definition whose queries run on the catalog's connection)
''' and loaded into TargetDefaultSchema.TargetTableName of TargetConnection.
''' </summary>
<Sql.SDL("BULK")>
<Sql.CategoryAttribute("Bulk")>
Public Class BulkAction
    Inherits EngineAction
    Implements IDataModel

    Public Property Name As String

    Public Property Sources As IEnumerable(Of ISource)

    Public Property TargetConnection As IDataSource

    Public Property TargetDefaultSchema As String = "dbo"

    Public Property Tables As List(Of TableModel)

    Public Property CommandTimeout As Integer = 30

    Public Property CleanMode As CleanTableMode = CleanTableMode.Drop

    ''' <summary>
    ''' The catalogs read from catalog sources, by source name, until Forget.
    ''' </summary>
    Private ReadOnly Catalogs As New ConcurrentDictionary(Of String, ICommonCatalog)(StringComparer.OrdinalIgnoreCase)

    Private ReadOnly Property TableModels As IEnumerable(Of ITableModel) Implements IDataModel.TableModels
        Get
            Return Tables.EmptyIfNull.Cast(Of ITableModel)
        End Get
    End Property

    Public Sub Forget() Implements IDataModel.Forget
        Catalogs.Clear()
    End Sub

    ''' <summary>
    ''' The source the table reads from (by SourceName), or Nothing.
    ''' </summary>
    Public Function GetSource(table As TableModel) As ISource
        Return Sources.EmptyIfNull.FirstOrDefault(Function(s) String.Equals(s.Name, table.SourceName, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' The catalog a catalog-definition source describes (read once until Forget), or Nothing for
    ''' any other source.
    ''' </summary>
    Public Function GetCatalog(table As TableModel) As ICommonCatalog
        Dim source = TryCast(GetSource(table), CatalogDefinition)
        If source Is Nothing Then Return Nothing
        Return Catalogs.GetOrAdd(source.Name, Function(n) source.ReadAllText.CronoDeserialize(Of ICommonCatalog))
    End Function

    ''' <summary>
    ''' The connection the table's rows are read through: the source itself when it is a
    ''' connection; for a catalog definition, the catalog's own connection, else the target.
    ''' </summary>
    Public Function GetDataSource(table As TableModel) As IDataSource
        Dim source = GetSource(table)
        If source Is Nothing Then Throw New ArgumentException(Language.Literals.DataSourceIsNotInformed & ": " & table.SourceName)
        If TypeOf source Is IDataSource Then Return DirectCast(source, IDataSource)
        Dim cat = GetCatalog(table)
        Return If(cat?.CustomConnection, If(cat?.DataSource, TargetConnection))
    End Function

    Public Function GetEngineContext(table As TableModel) As EngineContext
        Return GetDataSource(table).EngineContext
    End Function

    ''' <summary>
    ''' Where the table is loaded: TargetDefaultSchema.TargetTableName.
    ''' </summary>
    Public Function GetIdentifier(table As TableModel) As IIdentifier
        Dim schema = If(TargetDefaultSchema.IsNullOrEmpty, "dbo", TargetDefaultSchema)
        Return $"{schema.EncorchetaSiToca}.{table.TargetTableName.EncorchetaSiToca}".ToIdentifier
    End Function

    ''' <summary>
    ''' Reads the columns of every table that has none; a table whose source fails keeps none.
    ''' </summary>
    Public Sub TryEnsureAllTableWithColumns()
        For Each t In Tables.EmptyIfNull.Where(Function(tm) tm.Columns.IsNullOrEmpty)
            Try
                t.UpdateColumnsFromSource(Me)
            Catch ex As Exception
                Logger.WriteLine(ex.Message, MessageStyleEnum.Error)
            End Try
        Next
    End Sub

    Public Overrides Sub Invoke(engine As EngineContext)
        If TargetConnection Is Nothing Then Throw New ArgumentNullException(NameOf(TargetConnection))
        TargetConnection.CreateSchemaIfNotExist(If(TargetDefaultSchema.IsNullOrEmpty, "dbo", TargetDefaultSchema), engine)
        For Each table In Tables.EmptyIfNull
            If TypeOf table Is QueryTableModel AndAlso DirectCast(table, QueryTableModel).Query.Catalog Is Nothing Then
                DirectCast(table, QueryTableModel).Query.Catalog = GetCatalog(table)
            End If
            Dim data = table.ReadData(GetDataSource(table), GetEngineContext(table))
            engine.Execute(New BulkDataTableAction With {
                .Description = $"{table.SourceName}: {table.TargetTableName}",
                .Data = data,
                .CleanMode = Me.CleanMode,
                .TargetTable = GetIdentifier(table),
                .Connection = TargetConnection
            })
        Next
    End Sub

    Public Overrides Function ToString() As String
        Return If(Name, MyBase.ToString())
    End Function

End Class

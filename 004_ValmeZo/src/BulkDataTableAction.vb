' Loads one in-memory DataTable into a SQL Server table through SqlBulkCopy. Invoke uses the
' action's own connection or the engine's, cleans the target according to CleanMode, runs a
' create-table statement built from the DataTable's columns, and then streams the rows across with
' columns mapped by name. Assigning Data also records its TableName in SourceTableName. After a
' successful load, Data is cleared so the rows are released.
Imports System.Data.SqlClient
Imports Crono.Sql

Public Class BulkDataTableAction
  Inherits EngineAction
  Public Property Description As String
  Public Property CleanMode As CleanTableMode = CleanTableMode.Truncate
  Public Property Connection As IDataSource

  Private _Data As DataTable
  Public Property Data As DataTable
    Get
      Return _Data
    End Get
    Set(ByVal value As DataTable)
      _Data = value
      ' Assigning Nothing leaves the previous SourceTableName in place.
      If Not _Data Is Nothing Then Me.SourceTableName = _Data.TableName
    End Set
  End Property


  Friend SourceTableName As String
  Friend Columns As IEnumerable(Of String)
  Public Property BatchSize As Integer = 0
  Public Property TargetTable As IIdentifier

  Public Overrides Sub Invoke(engine As EngineContext)
    Dim con As IDataSource
    ' The action's own Connection takes precedence, and the engine's connection is the fallback.
    If Not Me.Connection Is Nothing Then
      con = Me.Connection
    Else
      con = engine.Connection
    End If

    Dim datasource As IDataSource = con.ActualDatasource

    ' Cleaning runs before the create statement, so creation sees the target as it is after
    ' cleaning.
    CleanTableAcion.Execute(TargetTable.FullName, CleanMode, con, engine)

    Dim createTableSQL As String = CreateTableBuilder.GetCreateTable(Data, TargetTable)
    ExecuteNonQuery(datasource, createTableSQL, engine)

    Using tReader As New System.Data.DataTableReader(Data)
      Using bulk As New SqlBulkCopy(datasource.ActualConnectionString, SqlBulkCopyOptions.Default)
      ' Zero keeps SqlBulkCopy's default, which sends each WriteToServer call as a single batch.
      If Not Me.BatchSize = 0 Then
        bulk.BatchSize = Me.BatchSize
      End If
      ' A timeout of 0 lets the copy run with no time limit.
      bulk.BulkCopyTimeout = 0
      For Each column As DataColumn In Data.Columns
        ' Columns are mapped by name, so the destination must have columns with the same names,
        ' and their order does not matter.
        bulk.ColumnMappings.Add(column.ColumnName, column.ColumnName)
      Next
      Me.Columns = Data.Columns.Cast(Of Object).Select(Function(dc) CType(dc, System.Data.DataColumn)).Select(Function(dc) dc.ColumnName).ToList
      bulk.DestinationTableName = Me.TargetTable.FullName
      Try
        bulk.WriteToServer(tReader)
      Catch ex As Exception
        Logger.WriteLine(String.Format(Language.Literals.ErrorReadingWritingColonParameter, Me.TargetTable.FullName), MessageStyleEnum.Error)
        ' Throw rethrows the original exception after its target name has been logged.
        Throw
      End Try
      End Using
    End Using

    Logger.WriteLine(String.Format(Language.Literals.PerformedBulkInsertOnParameter, TargetTable.FullName))
    'Destrucción de mis datos al acabar para que no se puedan volver a utilizar. Si están en el entorno van a ocupar RAM,
    'y no tiene sentido vivir más en la medida de lo posible.
    Data = Nothing
  End Sub

  Public Overrides Function ToString() As String
    If Description.IsNullOrEmpty Then
      Return MyBase.ToString()
    Else
      Return Description
    End If
  End Function
End Class

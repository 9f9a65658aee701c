Imports Sydadex.Sql
Public Class DeployCatalogAction
  Inherits EngineAction

  Private ReadOnly DataSource As IDataSource
  Private ReadOnly Catalog As CommonCatalog

  Public Sub New(cat As CommonCatalog, ds As IDataSource)
    Me.Catalog = cat
    Me.DataSource = ds
  End Sub

  ''' <summary>
  ''' Steps run in this order: each table with its non-primary indexes, then every foreign key once
  ''' all tables exist, then column drops, and views last, each after the views its query reads.
  ''' </summary>
  Protected Overrides Iterator Function CreateActions() As IEnumerable(Of EngineAction)
    Dim cols As IEnumerable(Of CommonTable) = (From t As ITable In Me.Catalog.Tables Select CType(t, CommonTable)).OrderBy(Function(t) t.TableName)
    ' Aliased tables and views get no table steps; everything is taken in table-name order, but each view
    ' after the views of the catalog its query reads (a CREATE VIEW fails when a view it reads does not exist yet).
    Dim tables As IEnumerable(Of CommonTable) = cols.Where(Function(t) Not t.IsView And Not t.HasAlias)
    Dim views = cols.Where(Function(t) t.IsView).ReferencedFirst(Function(v) If(TryCast(v.SydadexSqlView, IStatement)?.Identifiers, New List(Of IIdentifier)).
      SelectMany(Function(read) cols.Where(Function(r) r.IsView AndAlso r.TableName.EsIgualA(read.FullName))))
    For Each t In tables
      Yield New DeployCatalogTableAction(t)
      For Each i In t.Indexes.EmptyIfNull.Where(Function(idx) Not idx.IsPrimary)
        Yield New DeployCatalogTableIndex(t, i)
      Next
    Next
    For Each t In tables
      For Each fk In t.ForeignKeysToAdd(Me.DataSource)
        Yield New DeployCatalogForeignKeyAction(t, fk)
      Next
    Next
    For Each t In tables
      For Each columnName In t.ColumnsToDelete(Me.DataSource)
        Yield New DeployCatalogDropColumnAction(t, columnName)
      Next
    Next
    For Each t In views
      If t.SydadexSqlView IsNot Nothing Then
        Yield New DeployCatalogViewAction(t)
      End If
    Next
  End Function

  Public Overrides Sub Invoke(engine As EngineContext)
    Me.SubActions.Execute(engine)
  End Sub

  Public Function AllCode() As String
    ' The cast holds because CreateActions only yields step actions.
    Dim actions As IEnumerable(Of DeployCatalogStepAction) = Me.SubActions.Select(Function(action) CType(action, DeployCatalogStepAction))
    Return actions.Select(Function(action) action.SydadexSqlCode).JoinSpacedLines
  End Function

  Public Overrides Function ToString() As String
    Return $"Deploy DATABASE {Me.DataSource.DatabaseName}"
  End Function
End Class

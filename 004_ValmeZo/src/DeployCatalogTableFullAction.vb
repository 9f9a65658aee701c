' Deploys one table or view on its own. A view yields a single view step, and only when it has
' view SQL. A table yields its CREATE step, then its foreign keys to add, then its columns to
' drop, and the data source is used to work out both lists. No index steps are produced here,
' unlike the whole-catalog deploy.
Imports Sydadex.Sql

Public Class DeployCatalogTableFullAction
  Inherits EngineAction

  Private ReadOnly Table As CommonTable
  Private ReadOnly DataSource As IDataSource

  Public Sub New(table As CommonTable, ds As IDataSource)
    Me.Table = table
    Me.DataSource = ds
  End Sub

  Protected Overrides Iterator Function CreateActions() As IEnumerable(Of EngineAction)
    If Me.Table.IsView Then
      If Me.Table.SydadexSqlView IsNot Nothing Then
        Yield New DeployCatalogViewAction(Me.Table)
      End If
    Else
      Yield New DeployCatalogTableAction(Me.Table)
      For Each fk In Me.Table.ForeignKeysToAdd(Me.DataSource)
        Yield New DeployCatalogForeignKeyAction(Me.Table, fk)
      Next
      For Each columnName In Me.Table.ColumnsToDelete(Me.DataSource)
        Yield New DeployCatalogDropColumnAction(Me.Table, columnName)
      Next
    End If
  End Function

  Public Overrides Sub Invoke(engine As EngineContext)
    Me.SubActions.Execute(engine)
  End Sub

  ''' <summary>
  ''' Every sub-action created above is a DeployCatalogStepAction, so the cast holds, and their SQL
  ''' texts are joined with JoinSpacedLines.
  ''' </summary>
  Public Function AllCode() As String
    Dim actions As IEnumerable(Of DeployCatalogStepAction) = Me.SubActions.Select(Function(action) CType(action, DeployCatalogStepAction))
    Return actions.Select(Function(action) action.SydadexSqlCode).JoinSpacedLines
  End Function

End Class

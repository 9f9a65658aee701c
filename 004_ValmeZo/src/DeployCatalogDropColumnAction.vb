''' <summary>
''' Builds an ALTER TABLE statement that drops one named column from the table, using IF EXISTS so
''' that a column that is already gone does not fail the step.
''' </summary>
Public Class DeployCatalogDropColumnAction
  Inherits DeployCatalogStepAction

  Private ReadOnly Table As CommonTable
  Private ReadOnly ColumnName As String

  Public Sub New(table As CommonTable, columnName As String)
    Me.Table = table
    Me.ColumnName = columnName
  End Sub

  Public Overrides Function SydadexSqlCode() As String
    Return $"ALTER TABLE {Me.Table.TableName} DROP COLUMN IF EXISTS {Me.ColumnName.EncorchetaSiToca}"
  End Function

  Public Overrides Function ToString() As String
    Return $"DROP COLUMN {Me.ColumnName.EncorchetaSiToca}"
  End Function

End Class

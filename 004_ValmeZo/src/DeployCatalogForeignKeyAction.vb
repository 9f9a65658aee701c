Imports Sydadex.Sql

Public Class DeployCatalogForeignKeyAction
  Inherits DeployCatalogStepAction

  Private ReadOnly Table As ICommonTable
  Private ReadOnly ForeignKey As ForeignKey

    Public Sub New(table As ICommonTable, fk As IForeignKey)
    Me.Table = table
    ' fk must be a concrete ForeignKey; any other IForeignKey implementation makes this cast throw
    ' InvalidCastException.
    Me.ForeignKey = CType(fk, ForeignKey)
  End Sub

  ''' <summary>
  ''' Builds the statement clause by clause in fixed order (ALTER TABLE, constraint name, local
  ''' columns, referenced table and columns), each column list comma-joined.
  ''' </summary>
  Public Overrides Function SydadexSqlCode() As String
    Dim columnNames As String = Me.ForeignKey.ColumnNames.JoinComma
    Dim referencedColumnNames As String = Me.ForeignKey.ReferencedColumnNames.JoinComma
    Dim list As New List(Of String)
    list.Add($"ALTER TABLE {Me.Table.TableName}")
    list.Add($"ADD IF NOT EXISTS CONSTRAINT {Me.ForeignKey.Name.AddBrackets}")
    list.Add($"FOREIGN KEY ({columnNames})")
    list.Add($"REFERENCES {Me.ForeignKey.ReferencedTableName}({referencedColumnNames})")
    ' The ON DELETE clause is added only when the key has a delete rule; otherwise the statement
    ' ends at REFERENCES.
    If Me.ForeignKey.HasDeleteRule Then
      list.Add($"ON DELETE {Me.ForeignKey.DeleteRule}")
    End If
    ' Clauses are joined with single spaces, giving one line.
    Return list.Join(" ")
  End Function

  Public Overrides Function ToString() As String
    Return $"Deploy FOREIGN KEY {Me.ForeignKey.Name.AddBrackets}"
  End Function

End Class

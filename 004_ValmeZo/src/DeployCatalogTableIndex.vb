' Builds a CREATE INDEX IF NOT EXISTS statement for one non-primary, single-column index, and adds
' UNIQUE when the index is unique.
Imports Sydadex.Sql

Public Class DeployCatalogTableIndex
  Inherits DeployCatalogStepAction

  Private ReadOnly Index As TableIndex

  Private ReadOnly Table As CommonTable

  Public Sub New(table As CommonTable, index As TableIndex)
    Me.Index = index
    Me.Table = table
  End Sub

  Public Overrides Function SydadexSqlCode() As String
    If Me.Index.IsPrimary Then
      Throw New NotImplementedException
    End If
    If Me.Index.ColumnsCount <> 1 Then
      Throw New NotImplementedException
    End If
    ' For example, a unique index on column C gives "CREATE UNIQUE INDEX IF NOT EXISTS name ON
    ' table(C)".
    Dim type = If(Me.Index.IsUnique, "UNIQUE INDEX", "INDEX")
    Return $"CREATE {type} IF NOT EXISTS {Me.Index.Name.EncorchetaSiToca} ON {Me.Table.TableName}({Me.Index.Column})"
  End Function

  Public Overrides Function ToString() As String
    Return $"Deploy INDEX {Me.Index.Name.EncorchetaSiToca}"
  End Function
End Class

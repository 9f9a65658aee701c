' Builds one CREATE OR ALTER TABLE statement that lists every column of the table, one clause per
' line and indented. ColumnCode writes each column clause. A one-column primary key is written
' inline on its column, and a key of several columns becomes a trailing PRIMARY KEY clause.
Imports Sydadex.Sql
Imports System.Text

Public Class DeployCatalogTableAction
  Inherits DeployCatalogStepAction

  Private ReadOnly Table As CommonTable

  Public Sub New(table As CommonTable)
    Me.Table = table
  End Sub

  Public Overrides Function SydadexSqlCode() As String
    Dim sb As New StringBuilder
    sb.AppendLine($"CREATE OR ALTER TABLE {Me.Table.TableName}(")
    Dim columns As IEnumerable(Of String) = (From c As ITableColumn In Me.Table.TableColumns Select CType(c, ICommonTableColumn)).
      Select(Function(c) Me.ColumnCode(c))
    ' A key of several columns is one PRIMARY KEY clause after the columns.
    If Me.Table.PrimaryKeyColumns.Count > 1 Then
      columns = columns.Append($"PRIMARY KEY ({Me.Table.PrimaryKeyColumns.Select(Function(c) c.Name.EncorchetaSiToca).JoinComma})")
    End If
    sb.AppendLine(columns.JoinCommaLines.Tabulado)
    sb.AppendLine(")")
    Return sb.ToString
  End Function

  Private Function ColumnCode(column As ICommonTableColumn) As String
    ' The column of a one-column key gets its own PRIMARY KEY clause.
    Dim isPK As Boolean = Me.Table.PrimaryKeyColumns.Contains(column) AndAlso Me.Table.PrimaryKeyColumns.Count = 1
    Dim list As New List(Of String)
    Dim col As String = column.Name.EncorchetaSiToca
    list.Add(col)
    ' An identity column gets autoincrement in place of its data type, so its declared type is not
    ' written.
    If column.IsIdentity Then
      list.Add("autoincrement")
    Else
      list.Add(column.DataType)
    End If
    If Not column.IsNullable Then
      list.Add("NOT NULL")
    End If
    If isPK Then
      list.Add("PRIMARY KEY")
    End If
    ' Parts are joined with single spaces, so a non-null INT column that is the whole key gives
    ' "name INT NOT NULL PRIMARY KEY".
    Return list.Join(" ")
  End Function

  Public Overrides Function ToString() As String
    Return $"Deploy TABLE {Me.Table.TableName}"
  End Function

End Class

Imports System.Text
Public Class DeployCatalogViewAction
  Inherits DeployCatalogStepAction

  Private ReadOnly Table As CommonTable

  Public Sub New(table As CommonTable)
    Me.Table = table
  End Sub

  Public Overrides Function SydadexSqlCode() As String
    Dim sb As New StringBuilder
    sb.AppendLine($"CREATE OR REPLACE VIEW {Me.Table.TableName}")
    ' If SydadexSqlView is Nothing, only the CREATE line is produced; callers yield this step only
    ' when it is set.
    sb.AppendLine(Me.Table.SydadexSqlView?.SydadexSql)
    Return sb.ToString
  End Function

  Public Overrides Function ToString() As String
    Return $"Deploy VIEW {Me.Table.TableName}"
  End Function

End Class

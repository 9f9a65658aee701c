' Renders a statement headed by the UPDATE command and the table name, followed by each column's
' own SydadexSql text, comma-joined, and a closing semicolon.
Imports System.Text
Imports Sydadex.Sql

Public Class UpdateBuilder
  Inherits SqlBuilder

  Public Const Command As String = "UPDATE"

  Public Sub New(ByVal table As IIdentifier)
    MyBase.New(table)
  End Sub

  Public Sub New(ByVal sqlTable As SqlTable)
    MyBase.New(sqlTable)
  End Sub

  Public Sub New(ByVal tableObject As Object)
    MyBase.New(tableObject)
  End Sub

  Public Sub New(ByVal fullTableName As String)
    Me.New(fullTableName.ToIdentifier)
  End Sub

  Public Overrides ReadOnly Property SydadexSql As String
    Get
      ' Without columns or a table there is nothing to render, so the property returns Nothing
      ' instead of text.
      If Me.Values.IsNullOrEmpty Or Me.Table Is Nothing Then
        Return Nothing
      End If

      Dim sql As New StringBuilder

      sql.AppendLine($"{Command} {Me.Table.FullName}")
      sql.AppendLine("SELECT")

      Dim columns = Me.Values.Select(Function(c) New With {.c = c, .sql = c.SydadexSql}).Select(Function(x) x.sql)
      sql.Append(columns.JoinCommaLines.Tabulado)

      sql.AppendLine(";")

      Return sql.ToString
    End Get
  End Property

End Class

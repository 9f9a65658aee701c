' Renders a MERGE statement against the table with the NO_ALTER option, listing each BuilderColumn
' from Values as serialized value then name. Unlike InsertBuilder it leaves IsKey as set, so key
' columns carry the "#" marker in front of their names.
Imports Sydadex.Sql

Public Class MergeBuilder : Inherits SqlBuilder

    Public Sub New(table As IIdentifier)
        MyBase.New(table)
    End Sub

    Public Sub New(sqlTable As SqlTable)
        MyClass.New(sqlTable.Identifier)
    End Sub

    Public Sub New(tableObject As Object)
        MyBase.New(tableObject)
    End Sub

    Public Const Command As String = "MERGE"

    Public Overrides ReadOnly Property SydadexSql As String

        Get

            ' An empty Values list or a missing table yields Nothing instead of a statement.
            If Me.Values.IsNullOrEmpty Or Me.Table Is Nothing Then
                Return Nothing
            End If

            Dim str As New System.Text.StringBuilder
            str.AppendLine(Command & " " & Me.Table.FullName + " NO_ALTER")
            str.AppendLine("SELECT")

            Dim allValues As IEnumerable(Of BuilderColumn) = Me.Values
            Dim projected = allValues.Select(Function(c) New With {.c = c, .sql = c.SydadexSql})

            Dim cols As IEnumerable(Of String) = projected.Select(Function(a) a.sql)

            str.Append(cols.JoinCommaLines.Tabulado)

            str.AppendLine(";")
            Return str.ToString
        End Get

    End Property

End Class

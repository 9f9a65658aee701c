Imports System.Text.RegularExpressions
Namespace Global.Sydadex.Sql
    ''' <summary>CREATE [UNIQUE] [CLUSTERED] INDEX [IF NOT EXISTS] name ON table (columns).</summary>
    Public Class IndexStatement
        Inherits ScriptNode
        Implements IIndex

        Public Property IfNotExists As Boolean
        Public Property TableName As IIdentifier Implements IIndex.TableName
        Public ReadOnly Property IndexColumns As New List(Of String)
        Public Property IsUniqueIndex As Boolean
        Public Property IsClusteredIndex As Boolean


        Protected Overrides Function TranspileText(text As String, context As Object) As String
            ' T-SQL needs a name: a nameless index is named after its table and columns.
            Dim name = If(Main?.Name, $"IX_{TableName?.Name}_{String.Join("_", IndexColumns)}")
            ' A source without dialect gets the name as Ansi's do ("x"), since it does not read [x] as such.
            Dim d = SqlTextAdapter.DialectOf(context)
            If Main Is Nothing AndAlso TableName IsNot Nothing Then
                Dim quoted = If(d = SqlDialect.NotDefined, $"""{name}""", $"[{name}]")
                text = Regex.Replace(text, "\bINDEX\s+(IF\s+NOT\s+EXISTS\s+)?(?=ON\b)", Function(m) $"INDEX {m.Groups(1).Value}{quoted} ",
                                     RegexOptions.IgnoreCase)
            End If
            ' Ansi sources (PostgreSQL, MariaDB, SQLite) and those without dialect read IF NOT EXISTS as written.
            If Not IfNotExists OrElse d = SqlDialect.Ansi OrElse d = SqlDialect.NotDefined Then Return text
            text = Regex.Replace(text, "\bINDEX\s+IF\s+NOT\s+EXISTS\s+", "INDEX ", RegexOptions.IgnoreCase)
            Return $"IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'{name.Replace("'", "''")}' AND object_id = OBJECT_ID(N'{TableName.FullName.Replace("'", "''")}'))" & vbCrLf & text
        End Function
    End Class
End Namespace

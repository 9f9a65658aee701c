Imports System.Text.RegularExpressions
Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' CREATE SCHEMA / DATABASE [IF NOT EXISTS] name, CREATE ETL PROCESS name and ALTER TABLE t
    ''' ADD [IF NOT EXISTS] CONSTRAINT c ...: T-SQL gets the existence test the words ask for.
    ''' </summary>
    Public Class ConditionalCreateStatement
        Inherits ScriptNode

        Public Property ObjectKind As String
        Public Property IfNotExists As Boolean
        Public Property ConstraintName As IIdentifier

        Private Shared Function Lit(s As String) As String
            Return "N'" & If(s, String.Empty).Replace("'", "''") & "'"
        End Function

        Public Overrides Function Transpile(context As Object) As IEnumerable(Of String)
            If ObjectKind = "ETL PROCESS" Then
                ' The process is its database: created when missing, then used.
                Return {$"IF DB_ID({Lit(Main.Name)}) IS NULL CREATE DATABASE {Identifier.Bracket(Main.Name)}", $"USE {Identifier.Bracket(Main.Name)}"}
            End If
            Return MyBase.Transpile(context)
        End Function

        Protected Overrides Function TranspileText(text As String, context As Object) As String
            ' Ansi sources (PostgreSQL, MariaDB, SQLite) read IF NOT EXISTS as written, but for a
            ' constraint: they get ADD CONSTRAINT.
            If Not IfNotExists Then Return text
            If SqlTextAdapter.DialectOf(context) = SqlDialect.Ansi Then Return If(ObjectKind = "CONSTRAINT", Regex.Replace(text, "\bADD\s+IF\s+NOT\s+EXISTS\s+", "ADD ", RegexOptions.IgnoreCase), text)
            Select Case ObjectKind
                Case "SCHEMA"
                    ' CREATE SCHEMA must be alone in its batch, hence EXEC.
                    text = Regex.Replace(text, "\bSCHEMA\s+IF\s+NOT\s+EXISTS\s+", "SCHEMA ", RegexOptions.IgnoreCase)
                    Return $"IF SCHEMA_ID({Lit(Main.Name)}) IS NULL EXEC({Lit(text)})"
                Case "DATABASE"
                    text = Regex.Replace(text, "\bDATABASE\s+IF\s+NOT\s+EXISTS\s+", "DATABASE ", RegexOptions.IgnoreCase)
                    Return $"IF DB_ID({Lit(Main.Name)}) IS NULL" & vbCrLf & text
                Case "CONSTRAINT"
                    text = Regex.Replace(text, "\bADD\s+IF\s+NOT\s+EXISTS\s+", "ADD ", RegexOptions.IgnoreCase)
                    Dim objectName = If(Main.Schema Is Nothing, Identifier.Bracket(ConstraintName.Name), $"{Identifier.Bracket(Main.Schema)}.{Identifier.Bracket(ConstraintName.Name)}")
                    Return $"IF OBJECT_ID({Lit(objectName)}) IS NULL" & vbCrLf & text
                Case Else
                    Return text
            End Select
        End Function
    End Class
End Namespace

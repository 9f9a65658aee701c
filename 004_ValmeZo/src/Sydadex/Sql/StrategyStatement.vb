Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' A rule of the strategies file. IF SCHEMA s LOAD kind: loads into tables of schema s that
    ''' name no kind use kind. IF SCHEMA s statement: the statement follows every CREATE TABLE of
    ''' schema s, with @@TABLENAME (the bracketed full name), @@SCHEMA and @@NAME
    ''' (the bare parts) replaced. IF NOT EXISTS s LOAD / CREATE
    ''' TABLE: loads into schema s (or * for any) create their target table when it is missing.
    ''' The schema may be * for every schema.
    ''' </summary>
    Public Class StrategyStatement
        Inherits ScriptNode

        Friend RuleStart As Integer
        Public Property LoadKind As String
        Public Property Rule As ScriptNode

        Public ReadOnly Property SchemaName As String
            Get
                Return Main?.Name
            End Get
        End Property

        Public Function AppliesTo(table As IIdentifier) As Boolean
            If table Is Nothing Then Return False
            Return SchemaName = "*" OrElse String.Equals(SchemaName, If(table.Schema, "dbo"), StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>The rule's text for one table.</summary>
        Public Function RuleTextFor(table As IIdentifier) As String
            If Rule Is Nothing Then Return Nothing
            Return Rule.Text.
                Replace("@@TABLENAME", table.FullName).
                Replace("@@SCHEMA", If(table.Schema, "dbo")).
                Replace("@@NAME", table.Name)
        End Function

        ''' <summary>Rules are applied to the other files; they have no T-SQL of their own.</summary>
        Public Overrides Function Transpile(context As Object) As IEnumerable(Of String)
            Return {}
        End Function
    End Class
End Namespace

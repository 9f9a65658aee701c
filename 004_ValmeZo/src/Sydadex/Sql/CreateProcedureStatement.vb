Imports System.Text.RegularExpressions
Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' CREATE PROCEDURE [name] ... AS body. Written without a name it is auto-named after the
    ''' table its first load writes: [schema].[Load_table]. A procedure named Main (or ending in
    ''' _Main / .Main) is the entry of the project's flow.
    ''' </summary>
    Public Class CreateProcedureStatement
        Inherits ScriptNode
        Implements ICreateProcedure

        Friend BodyStart As Integer

        ''' <summary>
        ''' Walks depth-first in pre-order: each child comes before its own descendants. The node
        ''' passed in is never yielded itself.
        ''' </summary>
        Private Iterator Function Descendants(n As ScriptNode) As IEnumerable(Of ScriptNode)
            For Each c In n.Children
                Yield c
                For Each d In Descendants(c)
                    Yield d
                Next
            Next
        End Function

        Public ReadOnly Property Loads As IEnumerable(Of IEtlStatement) Implements ICreateProcedure.Loads
            Get
                ' Each read walks the whole tree again and returns a new list of every ETL
                ' statement in the body, in tree order.
                Return Descendants(Me).OfType(Of IEtlStatement).ToList
            End Get
        End Property

        Public ReadOnly Property Autonamed As Boolean Implements ICreateProcedure.Autonamed
            Get
                ' True when the source gave no name after CREATE PROCEDURE, so Name falls back to
                ' the name derived from the body table.
                Return Main Is Nothing
            End Get
        End Property

        ''' <summary>The table written by the first load, or by the first INSERT/UPDATE/MERGE.</summary>
        Public ReadOnly Property BodyTableName As String Implements ICreateProcedure.BodyTableName
            Get
                Return BodyTable?.FullName
            End Get
        End Property

        Private ReadOnly Property BodyTable As IIdentifier
            Get
                ' The first load's target wins. Only when there is no load does the first written
                ' table from TargetTables count, and the result is Nothing when the body writes no
                ' table.
                Dim l = Loads.FirstOrDefault
                If l IsNot Nothing Then Return l.TargetTable
                Return TargetTables.FirstOrDefault
            End Get
        End Property

        Public ReadOnly Property Name As IIdentifier Implements ICreateProcedure.Name
            Get
                ' A written name always wins. Otherwise the name comes from BodyTable through
                ' DefaultLoadProcedureName and is parsed back into an identifier. It is Nothing
                ' when there is no written name and no written table, and CreateProcedureName,
                ' IsMain and TranspileText then see Nothing.
                If Main IsNot Nothing Then Return Main
                Dim t = BodyTable
                If t Is Nothing Then Return Nothing
                Return Identifier.Parse(t.DefaultLoadProcedureName)
            End Get
        End Property

        Public Overrides ReadOnly Property MainIdentifier As IIdentifier
            Get
                ' Base-class consumers get the derived name too, so an auto-named procedure is
                ' identified by the name of its load table.
                Return Name
            End Get
        End Property

        Public ReadOnly Property CreateProcedureName As String Implements ICreateProcedure.CreateProcedureName
            Get
                Return Name?.FullName
            End Get
        End Property

        Public ReadOnly Property IsMain As Boolean Implements ICreateProcedure.IsMain
            Get
                Dim n = Name?.Name
                ' Only the last part of the name is tested, ignoring case: Main, Load_Main and
                ' x.main match. Domain does not, because main must follow the start of the name,
                ' an underscore or a dot.
                Return n IsNot Nothing AndAlso Regex.IsMatch(n, "(^|[_.])main$", RegexOptions.IgnoreCase)
            End Get
        End Property

        ''' <summary>Tables the body writes: load targets and INSERT/UPDATE/DELETE/MERGE/TRUNCATE targets.</summary>
        Public ReadOnly Property TargetTables As IEnumerable(Of IIdentifier) Implements ICreateProcedure.TargetTables
            Get
                ' A write is any ETL statement or one of these five instruction types; d.Main is
                ' taken as the table it writes.
                Dim writes = {InstructionType.Insert, InstructionType.Update, InstructionType.Delete, InstructionType.Merge, InstructionType.TruncateTable}
                ' Temporary tables (#) and variables (@) are dropped. Names that differ only by
                ' case are merged into one, keeping the first spelling, so the order follows each
                ' table's first appearance.
                Return Descendants(Me).
                    Where(Function(d) TypeOf d Is IEtlStatement OrElse writes.Contains(d.Type)).
                    Select(Function(d) d.Main).
                    Where(Function(i) i IsNot Nothing AndAlso Not i.Name.StartsWith("#") AndAlso Not i.Name.StartsWith("@")).
                    GroupBy(Function(i) i.FullName, StringComparer.OrdinalIgnoreCase).
                    Select(Function(g) g.First).
                    ToList
            End Get
        End Property

        Protected Overrides Function TranspileText(text As String, context As Object) As String
            ' This runs only when the name is missing from the source and a name can be derived.
            ' The name goes right after a leading CREATE [OR ALTER] PROC[EDURE], so CREATE PROC AS
            ' ... becomes CREATE PROC <name> AS .... Any $ is doubled so Regex.Replace does not
            ' read it as a group reference.
            If Main Is Nothing AndAlso Name IsNot Nothing Then
                ' The name is written where the source left it out.
                text = Regex.Replace(text, "^(CREATE\s+(OR\s+ALTER\s+)?PROC(EDURE)?)\s+", "$1 " & Name.FullName.Replace("$", "$$") & " ", RegexOptions.IgnoreCase)
            End If
            Return text
        End Function
    End Class
End Namespace

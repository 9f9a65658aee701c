Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' An expression over aggregates taken apart so that its total can be computed from totals:
    ''' each aggregate becomes a named atom (Bag: name -> aggregate SQL; AVG(x) becomes
    ''' SUM(x) / COUNT(x)) and ToExpression gives the expression over the atom names.
    ''' </summary>
    Public Class ExpressionAtomization

        Public ReadOnly Property Bag As New StringDictionary(Of String)
        Private ReadOnly Rewritten As ExpressionNode

        Private Shared ReadOnly Summable As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"SUM", "COUNT", "COUNT_BIG"}

        Friend Sub New(n As ExpressionNode)
            Rewritten = Atomize(n)
        End Sub

        ''' <summary>The expression written over the atoms, each read as a variable.</summary>
        Public Function ToExpression() As IExpression
            Return Rewritten
        End Function

        ''' <summary>A stable name for an atom, the same for the same SQL in every column.</summary>
        Private Shared Function AtomName(sql As String) As String
            Dim h As UInteger = 2166136261UI
            For Each c In sql.ToUpperInvariant
                h = CUInt((CULng(h Xor AscW(c)) * 16777619UL) And &HFFFFFFFFUL)
            Next
            Return "Atom$" & h.ToString("X8")
        End Function

        Private Function Atom(aggregate As ExpressionNode) As ExpressionNode
            Dim sql = aggregate.SydadexSql
            Dim name = AtomName(sql)
            If Not Bag.ContainsKey(name) Then Bag.Add(name, sql)
            Return New ExpressionNode With {.Kind = ExpressionNode.NodeKind.Name, .Parts = New List(Of String) From {name}}
        End Function

        Private Function Atomize(n As ExpressionNode) As ExpressionNode
            If n.Kind = ExpressionNode.NodeKind.Function Then
                If Summable.Contains(n.Op) Then Return Atom(n)
                If n.Op.Equals("AVG", StringComparison.OrdinalIgnoreCase) AndAlso n.Args.Count = 1 Then
                    Dim sum = Atom(New ExpressionNode With {.Kind = ExpressionNode.NodeKind.Function, .Op = "SUM", .Args = n.Args})
                    Dim count = Atom(New ExpressionNode With {.Kind = ExpressionNode.NodeKind.Function, .Op = "COUNT", .Args = n.Args})
                    Return New ExpressionNode With {.Kind = ExpressionNode.NodeKind.Binary, .Op = "/", .Args = New List(Of ExpressionNode) From {
                        New ExpressionNode With {.Kind = ExpressionNode.NodeKind.Function, .Op = "CAST", .Args = New List(Of ExpressionNode) From {sum, ExpressionNode.FromValue("float")}}, count}}
                End If
            End If
            If n.Args.Count = 0 Then Return n
            Return New ExpressionNode With {.Kind = n.Kind, .Op = n.Op, .Name = n.Name, .Parts = n.Parts, .Constant = n.Constant, .QueryText = n.QueryText, .Catalog = n.Catalog,
                                            .Args = n.Args.Select(Function(a) Atomize(a)).ToList}
        End Function
    End Class
End Namespace

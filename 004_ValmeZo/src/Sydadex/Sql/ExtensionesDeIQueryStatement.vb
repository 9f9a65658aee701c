Imports System.Runtime.CompilerServices
Namespace Global.Sydadex.Sql
    ''' <summary>What a query statement tells about the rows it returns.</summary>
    Public Module ExtensionesDeIQueryStatement

        ''' <summary>
        ''' One column per item of the SELECT list, named as the result names it; an item written
        ''' CAST(x AS type) gives its column that type, the others take theirs from the data.
        ''' </summary>
        <Extension>
        Public Function CreateColumns(query As IQueryStatement) As IEnumerable(Of IColumn)
            Dim stm = TryCast(query?.Query, SelectStm)
            If stm Is Nothing Then Return New List(Of IColumn)
            Return stm.Columns.Select(
                Function(c)
                    Dim n = TryCast(c.Expression, ExpressionNode)
                    Dim type As String = Nothing
                    If n IsNot Nothing AndAlso n.Kind = ExpressionNode.NodeKind.Function AndAlso n.Op.Equals("CAST", StringComparison.OrdinalIgnoreCase) AndAlso n.Args.Count = 2 Then
                        type = ExpressionNode.ToText(n.Args(1).Constant)
                    End If
                    Dim name = c.Alias
                    If n IsNot Nothing AndAlso n.Kind = ExpressionNode.NodeKind.Name AndAlso name = n.SydadexSql Then name = n.Parts.Last
                    Return CType(New ColumnDefinition With {.ColumnName = name, .DataType = type}, IColumn)
                End Function).ToList
        End Function
    End Module
End Namespace

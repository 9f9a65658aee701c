Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' The statements the SQL builders write. UPDATE t SELECT value #key, value column ... updates
    ''' the rows whose #-marked key columns match; MERGE t NO_ALTER SELECT ... inserts the rows whose
    ''' keys the table lacks and leaves the existing ones as they are; INSERT t SELECT ... is written
    ''' INSERT INTO t for Ansi sources.
    ''' </summary>
    Friend Class BuilderDmlStatement
        Inherits ScriptNode

        Protected Overrides Function TranspileText(text As String, context As Object) As String
            Dim tokens = SqlToken.Tokenize(text)
            If Type = InstructionType.Insert Then
                Return If(SqlTextAdapter.DialectOf(context) = SqlDialect.Ansi, text.Insert(tokens(0).End, " INTO"), text)
            End If
            Dim sel = tokens.FindIndex(Function(tk) tk.IsWord("SELECT"))
            Dim target = text.Substring(tokens(1).Start, tokens(If(Type = InstructionType.Merge, sel - 1, sel)).Start - tokens(1).Start).Trim
            ' The items of the SELECT list: value and column, # before the column marking a key.
            Dim items As New List(Of String), columns As New List(Of String), keys As New List(Of String)
            Dim first = sel + 1, depth = 0
            For i = sel + 1 To tokens.Count
                Dim tk = If(i < tokens.Count, tokens(i), Nothing)
                If tk IsNot Nothing AndAlso tk.IsSymbol("(") Then depth += 1
                If tk IsNot Nothing AndAlso tk.IsSymbol(")") Then depth -= 1
                If tk IsNot Nothing AndAlso (depth > 0 OrElse Not (tk.IsSymbol(",") OrElse tk.Kind = SqlTokenKind.Semicolon)) Then Continue For
                Dim name = tokens(i - 1)
                Dim marked = tokens(i - 2).IsSymbol("#")
                Dim column = Identifier.Bracket(Identifier.Unbracket(name.Text.TrimStart("#"c)))
                Dim valueEnd = If(marked, tokens(i - 2).Start, name.Start)
                items.Add(text.Substring(tokens(first).Start, valueEnd - tokens(first).Start).Trim & " " & column)
                columns.Add(column)
                If marked OrElse name.Text.StartsWith("#") Then keys.Add(column)
                first = i + 1
                If tk Is Nothing OrElse tk.Kind = SqlTokenKind.Semicolon Then Exit For
            Next
            Dim source = $"(SELECT {String.Join(", ", items)}) AS s"
            If Type = InstructionType.Merge Then
                Dim matched = If(keys.Count = 0, "1 = 0", String.Join(" AND ", keys.Select(Function(k) $"t.{k} = s.{k}")))
                Return $"MERGE INTO {target} AS t USING {source} ON {matched} " &
                       $"WHEN NOT MATCHED THEN INSERT ({String.Join(", ", columns)}) VALUES ({String.Join(", ", columns.Select(Function(c) "s." & c))});"
            End If
            Dim sets = columns.Except(keys).Select(Function(c) $"{c} = s.{c}")
            Dim where = If(keys.Count = 0, "", " WHERE " & String.Join(" AND ", keys.Select(Function(k) $"{target}.{k} = s.{k}")))
            Return $"UPDATE {target} SET {String.Join(", ", sets)} FROM {source}{where}"
        End Function
    End Class
End Namespace

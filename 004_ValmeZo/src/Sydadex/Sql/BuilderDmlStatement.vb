Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' The statements the SQL builders write. UPDATE t SELECT value #key, value column ... sets the
    ''' columns of the rows whose #-marked key columns hold those values; MERGE t NO_ALTER SELECT ...
    ''' inserts the row when the table lacks its keys and leaves an existing one as it is; INSERT [INTO] t
    ''' SELECT value column, ... fills the named columns (INSERT INTO t for Ansi sources).
    ''' </summary>
    Friend Class BuilderDmlStatement
        Inherits ScriptNode

        Protected Overrides Function TranspileText(text As String, context As Object) As String
            Dim tokens = SqlToken.Tokenize(text)
            Dim into = If(SqlTextAdapter.DialectOf(context) = SqlDialect.Ansi AndAlso Not tokens(1).IsWord("INTO"), " INTO", "")
            Dim sel = tokens.FindIndex(Function(tk) tk.IsWord("SELECT"))
            ' INSERT t (columns) ..., INSERT t VALUES and INSERT t SELECT ... FROM fill the columns in order.
            Dim positional = Type = InstructionType.Insert AndAlso (sel < 2 OrElse tokens.Take(sel).Any(Function(tk) tk.IsSymbol("(")) OrElse tokens.Any(Function(tk) tk.IsWord("FROM")))
            If positional Then Return text.Insert(tokens(0).End, into)
            Dim target = text.Substring(tokens(1).Start, tokens(If(Type = InstructionType.Merge, sel - 1, sel)).Start - tokens(1).Start).Trim
            ' The items of the SELECT list: value [AS] column, # before the column marking a key.
            Dim values As New List(Of String), columns As New List(Of String), keys As New List(Of Integer)
            Dim first = sel + 1, depth = 0
            For i = sel + 1 To tokens.Count
                Dim tk = If(i < tokens.Count, tokens(i), Nothing)
                If tk IsNot Nothing AndAlso tk.IsSymbol("(") Then depth += 1
                If tk IsNot Nothing AndAlso tk.IsSymbol(")") Then depth -= 1
                If tk IsNot Nothing AndAlso (depth > 0 OrElse Not (tk.IsSymbol(",") OrElse tk.Kind = SqlTokenKind.Semicolon)) Then Continue For
                Dim name = tokens(i - 1)
                Dim marked = tokens(i - 2).IsSymbol("#")
                Dim valueEnd = If(marked OrElse tokens(i - 2).IsWord("AS"), tokens(i - 2).Start, name.Start)
                ' Only a name after AS or after a complete value is a column; else (50 + 7) the values fill the columns in order.
                If Not (marked OrElse tokens(i - 2).IsWord("AS") OrElse
                        (name.IsName AndAlso (tokens(i - 2).Kind <> SqlTokenKind.Symbol OrElse tokens(i - 2).IsSymbol(")")))) Then
                    valueEnd = tokens(first).Start
                End If
                If marked OrElse name.Text.StartsWith("#") Then keys.Add(columns.Count)
                columns.Add(Identifier.Bracket(Identifier.Unbracket(name.Text.TrimStart("#"c))))
                values.Add(text.Substring(tokens(first).Start, valueEnd - tokens(first).Start).Trim)
                first = i + 1
                If tk Is Nothing OrElse tk.Kind = SqlTokenKind.Semicolon Then Exit For
            Next
            If Type = InstructionType.Insert Then
                If values.Any(Function(v) v.Length = 0) Then Return text.Insert(tokens(0).End, into)
                Return $"INSERT{into} {target} ({String.Join(", ", columns)}) SELECT {String.Join(", ", values)}"
            End If
            If Type = InstructionType.Merge Then
                Dim source = String.Join(", ", If(keys.Count = 0, Enumerable.Range(0, columns.Count), keys).Select(Function(k) $"{values(k)} {columns(k)}"))
                Dim matched = If(keys.Count = 0, "1 = 0", String.Join(" AND ", keys.Select(Function(k) $"t.{columns(k)} = s.{columns(k)}")))
                Return $"MERGE INTO {target} AS t USING (SELECT {source}) AS s ON {matched} " &
                       $"WHEN NOT MATCHED THEN INSERT ({String.Join(", ", columns)}) VALUES ({String.Join(", ", values)});"
            End If
            Dim sets = Enumerable.Range(0, columns.Count).Except(keys).Select(Function(c) $"{columns(c)} = {values(c)}")
            Dim where = If(keys.Count = 0, "", " WHERE " & String.Join(" AND ", keys.Select(Function(k) $"{columns(k)} = {values(k)}")))
            Return $"UPDATE {target} SET {String.Join(", ", sets)}{where}"
        End Function
    End Class
End Namespace

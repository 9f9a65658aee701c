Imports ValmeZo
Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Last touches of the T-SQL of a statement for where it runs: the variables of the parse
    ''' options written as their values, the metadata views (Crono$Tables ...) read as their
    ''' definitions, for Ansi sources "x" instead of [x] and LIMIT n instead of TOP n, and for
    ''' SQL Server's dialects 1 / 0 instead of TRUE / FALSE.
    ''' </summary>
    Friend Module SqlTextAdapter

        ''' <summary>The dialect of the context: its parse options, else its connection's.</summary>
        Friend Function DialectOf(context As Object) As SqlDialect
            Dim ctx = TryCast(context, ISharedContext)
            If ctx Is Nothing Then Return SqlDialect.Anything
            Dim d = If(ctx.ParseOptions?.SqlDialect, SqlDialect.Anything)
            If d = SqlDialect.Anything AndAlso ctx.Connection IsNot Nothing Then d = ctx.Connection.ActualDialect
            Return d
        End Function

        Friend Function Adapt(text As String, context As Object) As String
            If String.IsNullOrEmpty(text) Then Return text
            Dim variables = TryCast(context, ISharedContext)?.ParseOptions?.Variables
            If variables IsNot Nothing Then text = New ExpressionDictionary(variables.Where(Function(v) v IsNot Nothing).Select(Function(v) New KeyValuePair(Of String, IExpression)(v.Name, v.Expression))).ApplyValues(text, DialectOf(context))
            text = ExpandViews(text)
            If DialectOf(context) = SqlDialect.Ansi Then
                text = ToAnsi(text)
            ElseIf DialectOf(context) <> SqlDialect.NotDefined Then
                text = BooleansAsBits(text)
            End If
            Return text
        End Function

        ''' <summary>TRUE and FALSE as 1 and 0, the Boolean values T-SQL takes.</summary>
        Private Function BooleansAsBits(text As String) As String
            Dim tokens = SqlToken.TryTokenize(text)
            If tokens Is Nothing Then Return text
            Dim sb As New System.Text.StringBuilder(text)
            For Each tk In tokens.Where(Function(t) t.IsWord("TRUE", "FALSE")).Reverse
                sb.Remove(tk.Start, tk.Length).Insert(tk.Start, If(tk.IsWord("TRUE"), "1", "0"))
            Next
            Return sb.ToString
        End Function

        ''' <summary>FROM / JOIN Crono$View [alias] becomes FROM (definition) AS alias.</summary>
        Private Function ExpandViews(text As String) As String
            Dim tokens = SqlToken.TryTokenize(text)
            If tokens Is Nothing Then Return text
            Dim sb As New System.Text.StringBuilder
            Dim pos = 0
            For i = 0 To tokens.Count - 2
                If Not tokens(i).IsWord("FROM", "JOIN") OrElse Not tokens(i + 1).IsName Then Continue For
                Dim j = i + 1
                While j + 2 < tokens.Count AndAlso tokens(j + 1).IsSymbol(".") AndAlso tokens(j + 2).IsName
                    j += 2
                End While
                Dim first = tokens(i + 1), last = tokens(j)
                If last.Start < pos Then Continue For
                Dim name = text.Substring(first.Start, last.End - first.Start)
                Dim definition = SydadexViews.Definition(name)
                If definition Is Nothing Then Continue For
                Dim hasAlias = j + 1 < tokens.Count AndAlso (tokens(j + 1).IsWord("AS") OrElse (tokens(j + 1).IsName AndAlso Not tokens(j + 1).IsWord("WHERE", "JOIN", "INNER", "LEFT", "RIGHT", "FULL", "CROSS", "OUTER", "GROUP", "ORDER", "UNION", "ON", "HAVING", "OPTION", "WITH")))
                sb.Append(text, pos, first.Start - pos)
                sb.Append("(" & definition & ")")
                If Not hasAlias Then sb.Append(" AS " & Identifier.Bracket(Identifier.Unbracket(last.Text)))
                pos = last.End
            Next
            sb.Append(text, pos, text.Length - pos)
            Return sb.ToString
        End Function

        ''' <summary>[x] as "x"; SELECT [DISTINCT] TOP n ... as SELECT ... LIMIT n.</summary>
        Friend Function ToAnsi(text As String) As String
            Dim tokens = SqlToken.TryTokenize(text)
            If tokens Is Nothing Then Return text
            Dim sb As New System.Text.StringBuilder
            Dim pos = 0
            Dim limit As String = Nothing
            For i = 0 To tokens.Count - 1
                Dim tk = tokens(i)
                If tk.Kind = SqlTokenKind.QuotedIdentifier AndAlso tk.Text.StartsWith("[") Then
                    sb.Append(text, pos, tk.Start - pos)
                    sb.Append("""" & Identifier.Unbracket(tk.Text).Replace("""", """""") & """")
                    pos = tk.End
                ElseIf tk.IsWord("TOP") AndAlso limit Is Nothing AndAlso i > 0 AndAlso tokens(i - 1).IsWord("SELECT", "DISTINCT") AndAlso i + 1 < tokens.Count Then
                    Dim n = tokens(i + 1)
                    Dim lastTk = n
                    If n.IsSymbol("(") AndAlso i + 3 < tokens.Count AndAlso tokens(i + 3).IsSymbol(")") Then
                        n = tokens(i + 2) : lastTk = tokens(i + 3)
                    End If
                    If n.Kind <> SqlTokenKind.Number Then Continue For
                    sb.Append(text, pos, tk.Start - pos)
                    limit = n.Text
                    pos = lastTk.End
                    ' the blank after the number stays as the separator
                End If
            Next
            sb.Append(text, pos, text.Length - pos)
            Dim result = sb.ToString
            If limit IsNot Nothing Then result = result.TrimEnd.TrimEnd(";"c) & " LIMIT " & limit
            Return result
        End Function

        ''' <summary>
        ''' CONCAT(a, b) as the standard (a || b), each value as text and a null as empty: the CONCAT of a catalog query, typed or
        ''' written by its LIKE forms and empty values, for Ansi sources, as SQLite lacks CONCAT before 3.44.
        ''' </summary>
        Friend Function ConcatAsAnsi(text As String) As String
            Dim tokens = SqlToken.TryTokenize(text)
            If tokens Is Nothing Then Return text
            Dim sb As New System.Text.StringBuilder
            Dim pos = 0
            For i = 0 To tokens.Count - 1
                Dim tk = tokens(i)
                If tk.Start < pos OrElse Not tk.IsWord("CONCAT") OrElse i + 1 = tokens.Count OrElse Not tokens(i + 1).IsSymbol("(") Then Continue For
                Dim args As New List(Of String), depth = 0, start = tokens(i + 1).End, k = i
                Do
                    k += 1
                    If k = tokens.Count Then Exit Do
                    depth += If(tokens(k).IsSymbol("("), 1, If(tokens(k).IsSymbol(")"), -1, 0))
                    If depth = 0 OrElse (depth = 1 AndAlso tokens(k).IsSymbol(",")) Then
                        args.Add(ConcatAsAnsi(text.Substring(start, tokens(k).Start - start)).Trim)
                        start = tokens(k).End
                    End If
                Loop Until depth = 0
                If depth <> 0 Then Continue For
                sb.Append(text, pos, tk.Start - pos)
                sb.Append("(" & String.Join(" || ", args.Select(
                    Function(a) If(SqlToken.TryTokenize(a)?.Count = 1 AndAlso SqlToken.TryTokenize(a)(0).Kind = SqlTokenKind.String, a,
                                   $"COALESCE(CAST({a} AS VARCHAR), '')"))) & ")")
                pos = tokens(k).End
            Next
            sb.Append(text, pos, text.Length - pos)
            Return sb.ToString
        End Function
    End Module
End Namespace

Imports System.Globalization
Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Reads an expression: OR, AND, NOT, comparisons (=, &lt;&gt;, !=, &lt;, &gt;, &lt;=, &gt;=,
    ''' [NOT] LIKE, [NOT] IN, [NOT] BETWEEN, IS [NOT] NULL), + - &amp; ||, * / %, unary - and ~,
    ''' literals ('text', N'text', numbers, TRUE, FALSE, YES, NO, NULL), @variables, dotted names, function
    ''' calls (f(x ORDER BY y DESC), f(...) OVER (window)), CASE, EXISTS (SELECT ...), (SELECT ...) and
    ''' lists (a, b, c).
    ''' </summary>
    Friend Class ExpressionParser

        ''' <summary>
        ''' Words that belong to the grammar; ParsePrimary refuses a bare unquoted word from this
        ''' set as a name. A word such as WHERE after an expression therefore stops the expression
        ''' instead of being read as a column. Words are compared without case.
        ''' </summary>
        Private Shared ReadOnly Reserved As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "AND", "OR", "NOT", "LIKE", "IN", "BETWEEN", "IS", "NULL", "TRUE", "FALSE", "CASE", "WHEN", "THEN",
            "ELSE", "END", "EXISTS", "SELECT", "FROM", "WHERE", "AS", "THAT", "CONTAINS", "YES", "NO"}

        ''' <summary>
        ''' Gives other code the same case-insensitive check without exposing the set itself, so
        ''' "and" and "AND" both count as reserved.
        ''' </summary>
        Friend Shared Function IsReserved(word As String) As Boolean
            Return Reserved.Contains(word)
        End Function

        ''' <summary>
        ''' Kept for error locations and for the raw slices some nodes hold: sub-query text, OVER
        ''' windows and CAST types.
        ''' </summary>
        Private ReadOnly Source As String
        ''' <summary>
        ''' T holds the tokens and P is the index of the next unread one. Each Parse method starts
        ''' reading at P and leaves P just after what it consumed.
        ''' </summary>
        Private ReadOnly T As List(Of SqlToken)
        Private P As Integer

        Public Sub New(source As String)
            ' A Nothing source is read as empty text, so it gives no tokens and Parse then fails.
            Me.Source = If(source, String.Empty)
            T = SqlToken.Tokenize(Me.Source).Where(Function(x) x.Kind <> SqlTokenKind.BatchSeparator OrElse True).ToList
        End Sub

        ''' <summary>
        ''' Precedence runs from OR, the lowest, through AND, NOT, comparison, additive and
        ''' multiplicative to unary and primary. One trailing semicolon is allowed. Any other token
        ''' left over fails, so "a b" throws near "b" instead of returning a.
        ''' </summary>
        Public Shared Function Parse(text As String) As ExpressionNode
            Dim p As New ExpressionParser(text)
            ' Empty or blank text gives no tokens and fails here near "?" before any parsing
            ' starts.
            If p.T.Count = 0 Then Throw p.Fail("?")
            Dim e = p.ParseOr()
            If p.P < p.T.Count AndAlso p.T(p.P).Kind = SqlTokenKind.Semicolon Then p.P += 1
            If p.P < p.T.Count Then Throw p.Fail(p.T(p.P).Text)
            Return e
        End Function

        ''' <summary>
        ''' Looks o tokens ahead without moving P. Past the end it returns Nothing, which lets
        ''' callers test later tokens without their own bounds checks.
        ''' </summary>
        Private Function Tok(Optional o As Integer = 0) As SqlToken
            Dim i = P + o
            Return If(i < T.Count, T(i), Nothing)
        End Function

        Private Function IsWord(o As Integer, ParamArray w As String()) As Boolean
            Dim tk = Tok(o)
            Return tk IsNot Nothing AndAlso tk.IsWord(w)
        End Function

        Private Function IsSym(o As Integer, s As String) As Boolean
            Dim tk = Tok(o)
            Return tk IsNot Nothing AndAlso tk.IsSymbol(s)
        End Function

        ''' <summary>
        ''' Builds the error but does not throw it. Its location is the current token or, at the end
        ''' of input, a zero-length spot after the source's last character. The message quotes near
        ''' and the whole source.
        ''' </summary>
        Private Function Fail(near As String) As Exception
            Dim tk = Tok()
            Dim loc = If(tk Is Nothing, New Location(Source, Source.Length, 0), New Location(Source, tk.Start, tk.Length))
            Return New Global.Crono.Sql.SyntaxErrorException($"{ValmeZo.Language.Literals.ThereIsASyntaxError} '{near}' ({Source})", loc)
        End Function

        Private Sub ExpectSym(s As String)
            ' When the symbol is missing, the error names the token actually found, or the
            ' expected symbol when the input has ended.
            If Not IsSym(0, s) Then Throw Fail(If(Tok()?.Text, s))
            P += 1
        End Sub

        ''' <summary>
        ''' The node takes any number of arguments; BETWEEN passes three.
        ''' </summary>
        Private Shared Function Bin(op As String, ParamArray args As ExpressionNode()) As ExpressionNode
            Return New ExpressionNode With {.Kind = ExpressionNode.NodeKind.Binary, .Op = op, .Args = args.ToList}
        End Function

        Private Shared Function Un(op As String, arg As ExpressionNode) As ExpressionNode
            Return New ExpressionNode With {.Kind = ExpressionNode.NodeKind.Unary, .Op = op, .Args = New List(Of ExpressionNode) From {arg}}
        End Function

        ''' <summary>
        ''' Left-associative: "a OR b OR c" becomes OR(OR(a, b), c).
        ''' </summary>
        Private Function ParseOr() As ExpressionNode
            Dim l = ParseAnd()
            While IsWord(0, "OR")
                P += 1
                l = Bin("OR", l, ParseAnd())
            End While
            Return l
        End Function

        Private Function ParseAnd() As ExpressionNode
            Dim l = ParseNot()
            ' "&&" is stored under the op "AND", so both spellings give the same node.
            While IsWord(0, "AND") OrElse IsSym(0, "&&")
                P += 1
                l = Bin("AND", l, ParseNot())
            End While
            Return l
        End Function

        ''' <summary>
        ''' Ops that a leading NOT folds into instead of wrapping. The two-word entries match the
        ''' ops ParseComparison builds for STARTS WITH and ENDS WITH.
        ''' </summary>
        Private Shared ReadOnly Negatable As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "LIKE", "IN", "BETWEEN", "THAT", "CONTAINS", "STARTS WITH", "ENDS WITH"}

        Private Function ParseNot() As ExpressionNode
            If IsWord(0, "NOT") Then
                P += 1
                ' NOT recurses, so "NOT NOT x LIKE y" first folds into "NOT LIKE". Because "NOT
                ' LIKE" is not in Negatable, the outer NOT then wraps it as Un("NOT", ...).
                Dim inner = ParseNot()
                ' NOT x LIKE y is x NOT LIKE y: one predicate with the negated operator.
                If inner.Kind = ExpressionNode.NodeKind.Binary AndAlso Negatable.Contains(inner.Op) Then
                    inner.Op = "NOT " & inner.Op.ToUpperInvariant
                    Return inner
                End If
                ' An IS IN built by ParsePrimary is flipped in place rather than wrapped.
                If inner.Kind = ExpressionNode.NodeKind.Unary AndAlso inner.Op = "IS IN" Then
                    inner.Op = "IS NOT IN"
                    Return inner
                End If
                Return Un("NOT", inner)
            End If
            Return ParseComparison()
        End Function

        ''' <summary>
        ''' Comparisons chain left to right at one level: "a = b = c" becomes =(=(a, b), c). Each
        ''' operand is additive, so "a + 1 &lt; b" compares the sum.
        ''' </summary>
        Private Function ParseComparison() As ExpressionNode
            Dim l = ParseAdditive()
            Do
                Dim tk = Tok()
                If tk Is Nothing Then Return l
                If tk.Kind = SqlTokenKind.Symbol AndAlso {"=", "==", "<>", "!=", "<", ">", "<=", ">="}.Contains(tk.Text) Then
                    P += 1
                    ' "==" is stored as "=", so both spellings give the same node.
                    l = Bin(If(tk.Text = "==", "=", tk.Text), l, ParseAdditive())
                    Continue Do
                End If
                Dim negated = False
                ' NOT is consumed only before one of these words. "x NOT STARTS y", which has no
                ' WITH, sets negated, matches no branch and fails near NOT at the Else.
                If tk.IsWord("NOT") AndAlso IsWord(1, "LIKE", "IN", "BETWEEN", "THAT", "CONTAINS", "STARTS", "ENDS") Then negated = True : P += 1
                Dim prefix = If(negated, "NOT ", "")
                If IsWord(0, "THAT") Then
                    ' x THAT (condition): the items of x that meet the condition.
                    P += 1
                    ' THAT requires parentheses (asList False), so its condition can be any OR
                    ' expression.
                    l = Bin(prefix & "THAT", l, ParseParenthesised(False))
                ElseIf IsWord(0, "CONTAINS") OrElse (IsWord(0, "STARTS", "ENDS") AndAlso IsWord(1, "WITH")) Then
                    ' The op is "CONTAINS", or the upper-cased word followed by " WITH". P skips
                    ' one word or two accordingly.
                    Dim op = If(IsWord(0, "CONTAINS"), "CONTAINS", Tok().Upper & " WITH")
                    P += If(op = "CONTAINS", 1, 2)
                    l = Bin(prefix & op, l, ParseParenthesised(True))
                ElseIf IsWord(0, "LIKE") Then
                    P += 1
                    ' The pattern is additive, so "x LIKE 'a' & y" concatenates before matching.
                    l = Bin(prefix & "LIKE", l, ParseAdditive())
                ElseIf IsWord(0, "IN") Then
                    P += 1
                    l = Bin(prefix & "IN", l, ParseParenthesised(True))
                ElseIf IsWord(0, "BETWEEN") Then
                    P += 1
                    ' The lower bound is additive, so the AND that follows is the range's and not
                    ' a logical one. "x BETWEEN 1 AND 5 AND y" gives AND(BETWEEN(x, 1, 5), y).
                    Dim lo = ParseAdditive()
                    If Not IsWord(0, "AND") Then Throw Fail("AND")
                    P += 1
                    l = Bin(prefix & "BETWEEN", l, lo, ParseAdditive())
                ElseIf IsWord(0, "IS") Then
                    ' Only IS NULL and IS NOT NULL are read after an operand. IS IN is read by
                    ' ParsePrimary when IS starts an operand.
                    P += 1
                    Dim notNull = IsWord(0, "NOT")
                    If notNull Then P += 1
                    If Not IsWord(0, "NULL") Then Throw Fail("NULL")
                    P += 1
                    l = Un(If(notNull, "IS NOT NULL", "IS NULL"), l)
                Else
                    If negated Then Throw Fail("NOT")
                    Return l
                End If
            Loop
        End Function

        Private Function ParseAdditive() As ExpressionNode
            Dim l = ParseMultiplicative()
            Do
                Dim tk = Tok()
                ' "&" and "||" share the precedence of + and -, and Op keeps the symbol as
                ' written.
                If tk IsNot Nothing AndAlso tk.Kind = SqlTokenKind.Symbol AndAlso {"+", "-", "&", "||"}.Contains(tk.Text) Then
                    P += 1
                    l = Bin(tk.Text, l, ParseMultiplicative())
                Else
                    Return l
                End If
            Loop
        End Function

        Private Function ParseMultiplicative() As ExpressionNode
            Dim l = ParseUnary()
            Do
                Dim tk = Tok()
                If tk IsNot Nothing AndAlso tk.Kind = SqlTokenKind.Symbol AndAlso {"*", "/", "%"}.Contains(tk.Text) Then
                    P += 1
                    l = Bin(tk.Text, l, ParseUnary())
                Else
                    Return l
                End If
            Loop
        End Function

        ''' <summary>
        ''' Unary operators bind tighter than * and recurse. A minus before a numeric constant folds
        ''' into a constant, so "-5" becomes the value -5 computed as 0 - 5. "-x" stays Un("-", x).
        ''' A unary plus is dropped.
        ''' </summary>
        Private Function ParseUnary() As ExpressionNode
            If IsSym(0, "-") OrElse IsSym(0, "~") Then
                Dim op = Tok().Text
                P += 1
                Dim arg = ParseUnary()
                If op = "-" AndAlso arg.Kind = ExpressionNode.NodeKind.Constant AndAlso ExpressionNode.IsNumber(arg.Constant) Then
                    Return ExpressionNode.FromValue(ExpressionNode.Arithmetic("-", 0, arg.Constant))
                End If
                Return Un(op, arg)
            End If
            If IsSym(0, "+") Then P += 1 : Return ParseUnary()
            Return ParsePrimary()
        End Function

        ''' <summary>"(" expression ")", "(" list ")" or "(" SELECT ... ")".</summary>
        Private Function ParseParenthesised(asList As Boolean) As ExpressionNode
            ' Without "(", a list context takes one additive operand as a one-item list, so "x IN
            ' 3" reads like "x IN (3)". Everywhere else "(" is required.
            If Not IsSym(0, "(") Then
                If asList Then Return New ExpressionNode With {.Kind = ExpressionNode.NodeKind.List, .Args = New List(Of ExpressionNode) From {ParseAdditive()}}
                Throw Fail(If(Tok()?.Text, "("))
            End If
            ' "(SELECT" or "(WITH" is not parsed; its text is kept as a Query node.
            If IsWord(1, "SELECT", "WITH") Then Return ParseSubquery()
            P += 1
            Dim items As New List(Of ExpressionNode)
            If Not IsSym(0, ")") Then
                items.Add(ParseOr())
                While IsSym(0, ",")
                    P += 1
                    items.Add(ParseOr())
                End While
            End If
            ExpectSym(")")
            ' In an expression "(a)" is just a, while "()" and "(a, b)" are lists. In a list
            ' context "(a)" stays a one-item list.
            If asList OrElse items.Count <> 1 Then Return New ExpressionNode With {.Kind = ExpressionNode.NodeKind.List, .Args = items}
            Return items(0)
        End Function

        ''' <summary>
        ''' Walks from the "(" to its matching ")" by depth without parsing inside. If the input
        ''' ends first, it fails near ")". The same walk takes the window of OVER.
        ''' </summary>
        Private Function ParseSubquery() As ExpressionNode
            Dim open = P
            Dim depth = 0
            Do
                Dim tk = Tok()
                If tk Is Nothing Then Throw Fail(")")
                If tk.IsSymbol("(") Then depth += 1
                If tk.IsSymbol(")") Then depth -= 1
                P += 1
            Loop While depth > 0
            ' The slice runs from just after the opening parenthesis to the start of the closing
            ' one, then is trimmed.
            Dim s = T(open).End
            Dim e = T(P - 1).Start
            Return New ExpressionNode With {.Kind = ExpressionNode.NodeKind.Query, .QueryText = Source.Substring(s, e - s).Trim}
        End Function

        Private Function ParsePrimary() As ExpressionNode
            Dim tk = Tok()
            If tk Is Nothing Then Throw Fail("?")
            Select Case tk.Kind
                Case SqlTokenKind.Number
                    P += 1
                    Return ExpressionNode.FromValue(ParseNumber(tk.Text))
                Case SqlTokenKind.String
                    P += 1
                    ' The quotes are removed, so the node holds the text value itself.
                    Return ExpressionNode.FromValue(ScriptParser.Unquote(tk.Text))
                Case SqlTokenKind.Variable
                    P += 1
                    Return New ExpressionNode With {.Kind = ExpressionNode.NodeKind.Variable, .Name = tk.Text}
                Case SqlTokenKind.Symbol
                    If tk.Text = "(" Then Return ParseParenthesised(False)
                    ' A lone "*" operand, as in COUNT(*), is a Star node.
                    If tk.Text = "*" Then P += 1 : Return New ExpressionNode With {.Kind = ExpressionNode.NodeKind.Star}
                    If tk.Text = "{" Then
                        ' {a, b, c}: a list.
                        P += 1
                        Dim items As New List(Of ExpressionNode)
                        If Not IsSym(0, "}") Then
                            items.Add(ParseOr())
                            While IsSym(0, ",") : P += 1 : items.Add(ParseOr()) : End While
                        End If
                        ExpectSym("}")
                        Return New ExpressionNode With {.Kind = ExpressionNode.NodeKind.List, .Args = items}
                    End If
                    Throw Fail(tk.Text)
                Case SqlTokenKind.Word, SqlTokenKind.QuotedIdentifier
                    If tk.Kind = SqlTokenKind.Word Then
                        Select Case tk.Upper
                            ' Literal words match through Upper, so null, Yes and TRUE all count.
                            Case "NULL" : P += 1 : Return ExpressionNode.FromValue(Nothing)
                            Case "TRUE", "YES" : P += 1 : Return ExpressionNode.FromValue(True)
                            Case "FALSE", "NO" : P += 1 : Return ExpressionNode.FromValue(False)
                            Case "CASE" : Return ParseCase()
                            Case "IS"
                                ' IS [NOT] IN (SELECT ...): the rows of the sub-query.
                                Dim negated = IsWord(1, "NOT")
                                ' P skips IS, the optional NOT and IN, then a parenthesised SELECT
                                ' or WITH must follow.
                                If Not IsWord(If(negated, 2, 1), "IN") Then Throw Fail("IS")
                                P += If(negated, 3, 2)
                                If Not (IsSym(0, "(") AndAlso IsWord(1, "SELECT", "WITH")) Then Throw Fail("(SELECT")
                                Return Un(If(negated, "IS NOT IN", "IS IN"), ParseSubquery())
                            Case "EXISTS"
                                P += 1
                                If Not IsSym(0, "(") Then Throw Fail("(")
                                Return Un("EXISTS", ParseSubquery())
                            Case "SELECT"
                                ' A bare SELECT is only accepted inside parentheses.
                                Throw Fail("(SELECT")
                        End Select
                        ' Quoted identifiers skip this check, so [AND] reads as a name.
                        If Reserved.Contains(tk.Text) Then Throw Fail(tk.Text)
                    End If
                    ' A dotted name keeps each part unbracketed; a part may be "*", as in t.*.
                    Dim parts As New List(Of String) From {Identifier.Unbracket(tk.Text)}
                    P += 1
                    While IsSym(0, ".") AndAlso Tok(1) IsNot Nothing AndAlso (Tok(1).IsName OrElse Tok(1).IsSymbol("*"))
                        parts.Add(Identifier.Unbracket(Tok(1).Text))
                        P += 2
                    End While
                    ' Only an unquoted word followed by "(" is a call. A bracketed name before "("
                    ' stays a name, and the "(" is left for the caller.
                    If IsSym(0, "(") AndAlso tk.Kind = SqlTokenKind.Word Then
                        Dim fn As New ExpressionNode With {.Kind = ExpressionNode.NodeKind.Function, .Op = String.Join(".", parts)}
                        P += 1
                        ' The type is copied raw up to the ")" at depth zero. "CAST(x AS
                        ' DECIMAL(10, 2))" gives the arguments x and the constant "DECIMAL(10,
                        ' 2)".
                        If fn.Op.Equals("CAST", StringComparison.OrdinalIgnoreCase) Then
                            ' CAST(value AS type): the type becomes a text argument.
                            fn.Args.Add(ParseOr())
                            If Not IsWord(0, "AS") Then Throw Fail("AS")
                            P += 1
                            Dim typeStart = Tok().Start
                            Dim depth = 0
                            While Tok() IsNot Nothing AndAlso Not (depth = 0 AndAlso IsSym(0, ")"))
                                If IsSym(0, "(") Then depth += 1
                                If IsSym(0, ")") Then depth -= 1
                                P += 1
                            End While
                            If Tok() Is Nothing Then Throw Fail(")")
                            fn.Args.Add(ExpressionNode.FromValue(Source.Substring(typeStart, Tok().Start - typeStart).Trim))
                        ElseIf Not IsSym(0, ")") Then
                            ' DISTINCT is kept in Name. The first argument is skipped when ORDER
                            ' BY comes straight away, as in "f(ORDER BY y)".
                            If IsWord(0, "DISTINCT") Then P += 1 : fn.Name = "DISTINCT"
                            If Not IsOrderBy() Then fn.Args.Add(ParseOr())
                            While IsSym(0, ",")
                                P += 1
                                fn.Args.Add(ParseOr())
                            End While
                            ' f(x ORDER BY y DESC): the order is the last argument.
                            If IsOrderBy() Then fn.Args.Add(ParseOrderBy())
                        End If
                        ExpectSym(")")
                        ' f(...) OVER (window): the window is kept as written.
                        If IsWord(0, "OVER") AndAlso IsSym(1, "(") Then P += 1 : fn.QueryText = ParseSubquery().QueryText
                        ' EXPRESSION_LIST (a, b): the SDL of a list of values read as a list.
                        If fn.Op.Equals("EXPRESSION_LIST", StringComparison.OrdinalIgnoreCase) Then Return New ExpressionNode With {.Kind = ExpressionNode.NodeKind.List, .Args = fn.Args}
                        Return fn
                    End If
                    ' [Name]|[guid]: a catalog item named with its guid.
                    Dim guid As String = Nothing
                    ' Only a one-part name can carry a |[guid]. Name holds the unbracketed guid,
                    ' or Nothing.
                    If parts.Count = 1 AndAlso IsSym(0, "|") AndAlso Tok(1)?.Kind = SqlTokenKind.QuotedIdentifier Then guid = Identifier.Unbracket(Tok(1).Text) : P += 2
                    Return New ExpressionNode With {.Kind = ExpressionNode.NodeKind.Name, .Parts = parts, .Name = guid}
                Case Else
                    Throw Fail(tk.Text)
            End Select
        End Function

        Private Function IsOrderBy() As Boolean
            Return IsWord(0, "ORDER") AndAlso IsWord(1, "BY")
        End Function

        ''' <summary>ORDER BY x [ASC|DESC], ...: the list of its items, DESC x for one in descending order.</summary>
        Private Function ParseOrderBy() As ExpressionNode
            ' Skips ORDER BY. DESC wraps its item and ASC is dropped, so "ORDER BY a DESC, b ASC"
            ' gives List[DESC(a), b].
            P += 2
            Dim node As New ExpressionNode With {.Kind = ExpressionNode.NodeKind.List, .Op = "ORDER BY"}
            Do
                Dim item = ParseOr()
                If IsWord(0, "DESC") Then
                    P += 1 : item = Un("DESC", item)
                ElseIf IsWord(0, "ASC") Then
                    P += 1
                End If
                node.Args.Add(item)
                If Not IsSym(0, ",") Then Return node
                P += 1
            Loop
        End Function

        ''' <summary>
        ''' When WHEN does not follow CASE, the next expression is the input and the op becomes
        ''' "CASE INPUT". Args are flat: the input if any, then each WHEN and THEN pair, then ELSE
        ''' if any. A searched CASE with an odd count therefore has an ELSE.
        ''' </summary>
        Private Function ParseCase() As ExpressionNode
            P += 1
            Dim node As New ExpressionNode With {.Kind = ExpressionNode.NodeKind.Case, .Op = "CASE"}
            If Not IsWord(0, "WHEN") Then
                node.Op = "CASE INPUT"
                node.Args.Add(ParseOr())
            End If
            While IsWord(0, "WHEN")
                P += 1
                node.Args.Add(ParseOr())
                If Not IsWord(0, "THEN") Then Throw Fail("THEN")
                P += 1
                node.Args.Add(ParseOr())
            End While
            If IsWord(0, "ELSE") Then
                P += 1
                node.Args.Add(ParseOr())
            End If
            If Not IsWord(0, "END") Then Throw Fail("END")
            P += 1
            Return node
        End Function

        ''' <summary>
        ''' Text without "." or E tries Integer, then Long. "3000000000" gives a Long, and anything
        ''' larger falls to Decimal. Text with "." gives a Decimal, so "1.5" is 1.5D. Any E gives a
        ''' Double, so "1e3" is 1000.0.
        ''' </summary>
        Friend Shared Function ParseNumber(text As String) As Object
            Dim i As Integer, l As Long, d As Decimal
            If Not text.Contains(".") AndAlso Not text.ToUpperInvariant.Contains("E") Then
                If Integer.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, i) Then Return i
                If Long.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, l) Then Return l
            End If
            If Not text.ToUpperInvariant.Contains("E") AndAlso Decimal.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
            Return Double.Parse(text, CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace

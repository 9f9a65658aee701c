Imports ValmeZo
Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' A SELECT (or WITH ... SELECT) statement. FROM DATABASE name reads the catalog of that
    ''' name instead of tables; a bare FROM DATABASE reads the current catalog.
    ''' </summary>
    Public Class SelectStm
        Inherits ScriptNode
        Implements IQueryStatement, ICronoConsulta

        ''' <summary>
        ''' Returns the statement itself, so a caller that asks an IQueryStatement for its query
        ''' gets this SELECT.
        ''' </summary>
        Public ReadOnly Property Query As IQueryStatement Implements IQueryStatement.Query
            Get
                Return Me
            End Get
        End Property

#Region "Parts"
        ''' <summary>
        ''' Holds what one pass over the text finds: the flags of the SELECT head, the tokens of
        ''' each select item, the catalog named after FROM DATABASE and the raw WHERE text.
        ''' </summary>
        Private Class SelectParts
            Public Distinct, All, Top, Percent As Boolean
            Public TopLimit As Integer
            Public Items As New List(Of List(Of SqlToken))
            Public CatalogName As String
            Public Where As String
        End Class

        ''' <summary>
        ''' The first call to Parts fills this and every later call reuses it, so the text is
        ''' tokenized only once.
        ''' </summary>
        Private _Parts As SelectParts

        ''' <summary>The main SELECT (the last top-level one of a WITH) taken apart.</summary>
        Private Function Parts() As SelectParts
            If _Parts IsNot Nothing Then Return _Parts
            Dim r As New SelectParts
            Dim text = Me.Text
            Dim tokens = SqlToken.Tokenize(text)
            ' depth counts open parentheses, so a SELECT inside a subquery or a CTE body is passed
            ' over; the first SELECT at depth zero is the one taken apart.
            Dim depth = 0, selectAt = -1
            For j = 0 To tokens.Count - 1
                If tokens(j).IsSymbol("(") Then depth += 1
                If tokens(j).IsSymbol(")") Then depth -= 1
                If depth = 0 AndAlso tokens(j).IsWord("SELECT") Then selectAt = j : Exit For
            Next
            ' Text with no top-level SELECT caches empty parts: no items, no flags, CatalogName
            ' Nothing.
            If selectAt < 0 Then _Parts = r : Return r
            Dim i = selectAt + 1
            ' DISTINCT and ALL may both appear, and each one sets its own flag.
            While i < tokens.Count AndAlso tokens(i).IsWord("DISTINCT", "ALL")
                If tokens(i).IsWord("DISTINCT") Then r.Distinct = True Else r.All = True
                i += 1
            End While
            If i < tokens.Count AndAlso tokens(i).IsWord("TOP") Then
                r.Top = True
                i += 1
                ' The limit is the token after TOP, or the one after its parenthesis, so TOP 5 and
                ' TOP (5) both give 5; a limit that is not a number, such as TOP (@n), leaves
                ' TopLimit at 0 while Top stays True.
                Dim limit = If(i < tokens.Count AndAlso tokens(i).IsSymbol("("), If(i + 1 < tokens.Count, tokens(i + 1), Nothing), If(i < tokens.Count, tokens(i), Nothing))
                If limit IsNot Nothing AndAlso limit.Kind = SqlTokenKind.Number Then Integer.TryParse(limit.Text, r.TopLimit)
                ' Skips the whole parenthesized limit up to its matching parenthesis, however deep
                ' it nests; a bare limit is a single token.
                If i < tokens.Count AndAlso tokens(i).IsSymbol("(") Then
                    Dim d = 0
                    Do
                        If tokens(i).IsSymbol("(") Then d += 1
                        If tokens(i).IsSymbol(")") Then d -= 1
                        i += 1
                    Loop While d > 0 AndAlso i < tokens.Count
                Else
                    i += 1
                End If
                If i < tokens.Count AndAlso tokens(i).IsWord("PERCENT") Then r.Percent = True : i += 1
                ' TOP n OVER (PARTITION BY g ORDER BY o): the window is no column.
                If i + 1 < tokens.Count AndAlso tokens(i).IsWord("OVER") AndAlso tokens(i + 1).IsSymbol("(") Then
                    ' Moves onto the parenthesis so the loop below counts it and stops just past
                    ' its match.
                    i += 1
                    Dim d = 0
                    Do
                        If tokens(i).IsSymbol("(") Then d += 1
                        If tokens(i).IsSymbol(")") Then d -= 1
                        i += 1
                    Loop While d > 0 AndAlso i < tokens.Count
                End If
                ' Skips WITH and the word after it, as in TOP 10 WITH TIES.
                If i < tokens.Count AndAlso tokens(i).IsWord("WITH") Then i += 2
            End If
            Dim cur As New List(Of SqlToken)
            depth = 0
            ' Counts CASE ... END at top level, so words inside a CASE are not read as clause
            ' boundaries.
            Dim caseDepth = 0
            Dim clause As String = "SELECT"
            Dim whereStart = -1, whereEnd = -1
            While i < tokens.Count
                Dim tk = tokens(i)
                If tk.IsSymbol("(") Then depth += 1
                If tk.IsSymbol(")") Then depth -= 1
                If depth = 0 AndAlso tk.IsWord("CASE") Then caseDepth += 1
                If depth = 0 AndAlso tk.IsWord("END") AndAlso caseDepth > 0 Then caseDepth -= 1
                ' A clause keyword or a semicolon outside parentheses and outside CASE ends the
                ' current clause.
                Dim boundary = depth = 0 AndAlso caseDepth = 0 AndAlso (tk.IsWord("FROM", "INTO", "WHERE", "GROUP", "ORDER", "UNION", "HAVING", "OPTION", "EXCEPT", "INTERSECT", "QUALIFY") OrElse tk.Kind = SqlTokenKind.Semicolon)
                If boundary Then
                    ' The WHERE text ends where the next boundary starts.
                    If clause = "WHERE" AndAlso whereEnd < 0 Then whereEnd = tk.Start
                    clause = tk.Upper
                    ' The condition starts at the token after WHERE; a WHERE with nothing after it
                    ' starts at the end of the text, which gives an empty condition.
                    If clause = "WHERE" Then whereStart = If(i + 1 < tokens.Count, tokens(i + 1).Start, text.Length)
                    ' CatalogName stays Nothing when the query has no FROM DATABASE, becomes the
                    ' unbracketed name for FROM DATABASE Sales, and becomes an empty string when
                    ' FROM DATABASE is followed by WHERE or another clause word, or by no name at
                    ' all.
                    If clause = "FROM" AndAlso i + 1 < tokens.Count AndAlso tokens(i + 1).IsWord("DATABASE") Then r.CatalogName = If(i + 2 < tokens.Count AndAlso tokens(i + 2).IsName AndAlso Not tokens(i + 2).IsWord("WHERE", "GROUP", "ORDER", "UNION", "HAVING", "OPTION", "EXCEPT", "INTERSECT", "QUALIFY"), Identifier.Unbracket(tokens(i + 2).Text), "")
                    ' The scan walks through FROM, INTO and WHERE only; any other clause ends it,
                    ' so a WHERE is cut at GROUP, ORDER, UNION and the like.
                    If clause <> "FROM" AndAlso clause <> "WHERE" AndAlso clause <> "INTO" Then Exit While
                ElseIf clause = "SELECT" Then
                    ' Top-level commas separate items; commas inside parentheses, as in function
                    ' arguments, stay in the item.
                    If depth = 0 AndAlso tk.IsSymbol(",") Then
                        r.Items.Add(cur) : cur = New List(Of SqlToken)
                    Else
                        cur.Add(tk)
                    End If
                End If
                i += 1
            End While
            ' The last item has no comma after it, so it is added here.
            If cur.Count > 0 Then r.Items.Add(cur)
            ' whereEnd is still unset only when the scan ran out of tokens, so the condition then
            ' runs to the end of the text.
            If whereStart >= 0 Then r.Where = text.Substring(whereStart, If(whereEnd < 0, If(i < tokens.Count, tokens(i).Start, text.Length), whereEnd) - whereStart).Trim
            _Parts = r
            Return r
        End Function

        ''' <summary>The name an item gives its column, or Nothing when it gives none.</summary>
        Private Shared Function ItemName(item As List(Of SqlToken)) As String
            ' The rules apply in order: an empty item or one ending in * has no name; name =
            ' expression gives name; a trailing string literal gives its unquoted text; otherwise
            ' the last name wins, so t.Price gives Price and Price AS p gives p.
            If item.Count = 0 Then Return Nothing
            Dim last = item.Last
            If last.IsSymbol("*") Then Return Nothing
            If item.Count >= 3 AndAlso item(1).IsSymbol("=") AndAlso item(0).IsName Then Return Identifier.Unbracket(item(0).Text)
            If last.Kind = SqlTokenKind.String AndAlso item.Count >= 2 Then Return ScriptParser.Unquote(last.Text)
            ' [Name]|[guid]: the item's name.
            If last.IsName AndAlso item.Count >= 3 AndAlso item(item.Count - 2).IsSymbol("|") Then Return Identifier.Unbracket(item(item.Count - 3).Text)
            If last.IsName Then Return Identifier.Unbracket(last.Text)
            Return Nothing
        End Function

        ''' <summary>
        ''' Names of the columns the SELECT returns (alias, alias = expression, or the column's own
        ''' name); Nothing when a * or an unnamed expression leaves them unknown.
        ''' </summary>
        Public Function OutputColumns() As List(Of String)
            Dim p = Parts()
            ' No items, as when no SELECT was found, means the columns are unknown.
            If p.Items.Count = 0 Then Return Nothing
            Dim names As New List(Of String)
            For Each item In p.Items
                Dim n = ItemName(item)
                ' A single unnamed item, such as a * or COUNT(*), makes the whole list unknown
                ' rather than partial.
                If n Is Nothing Then Return Nothing
                names.Add(n)
            Next
            Return names
        End Function
#End Region

        ''' <summary>The alias of the first table after FROM, or its name when it has none.</summary>
        Public Function FirstTableAliasName() As String
            ' For example, FROM dbo.Orders o gives o, and FROM dbo.Orders WHERE ... gives Orders;
            ' a FROM inside a subquery is passed over by depth, and no top-level FROM gives
            ' Nothing.
            Dim tokens = SqlToken.Tokenize(Text)
            Dim depth = 0
            ' Stops one token before the end so tokens(i + 1) always exists.
            For i = 0 To tokens.Count - 2
                If tokens(i).IsSymbol("(") Then depth += 1
                If tokens(i).IsSymbol(")") Then depth -= 1
                If depth = 0 AndAlso tokens(i).IsWord("FROM") AndAlso tokens(i + 1).IsName Then
                    Dim j = i + 1
                    Dim last = tokens(j)
                    ' Walks a dotted name such as schema.table to its last part.
                    While j + 2 < tokens.Count AndAlso tokens(j + 1).IsSymbol(".") AndAlso tokens(j + 2).IsName
                        j += 2 : last = tokens(j)
                    End While
                    Dim k = j + 1
                    If k < tokens.Count AndAlso tokens(k).IsWord("AS") Then k += 1
                    ' A word that starts a join or a clause is not an alias, so the table's own
                    ' name is used instead.
                    If k < tokens.Count AndAlso tokens(k).IsName AndAlso Not tokens(k).IsWord("WHERE", "JOIN", "INNER", "LEFT", "RIGHT", "FULL", "CROSS", "OUTER", "GROUP", "ORDER", "UNION", "ON", "WITH", "HAVING", "OPTION") Then
                        Return Identifier.Unbracket(tokens(k).Text)
                    End If
                    Return Identifier.Unbracket(last.Text)
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' A query over a catalog (FROM DATABASE name) becomes the T-SQL of that catalog's tables;
        ''' any other is its own text.
        ''' </summary>
        Public Overrides Function Transpile(context As Object) As IEnumerable(Of String)
            ' CatalogName is set for every FROM DATABASE query, including the empty name of a bare
            ' one.
            If CatalogName IsNot Nothing Then
                Dim dialect = SqlTextAdapter.DialectOf(context)
                ' The catalog query is transpiled with the ANSI flag taken from the context's
                ' dialect; the WITH header values are then written into it, and the result is
                ' adapted to the context as one string.
                Dim sql = HeaderValues().ApplyValues(Me.TranspileCatalogQuery(Me.ResolveCatalog(context), dialect = SqlDialect.Ansi), dialect)
                Return {SqlTextAdapter.Adapt(sql, context)}
            End If
            Return MyBase.Transpile(context)
        End Function

        ''' <summary>The values of the parameters a report writes before its query: WITH (@a = 1, @b = 'x') SELECT ...</summary>
        Private Function HeaderValues() As ExpressionDictionary
            Dim dic As New ExpressionDictionary
            Dim tokens = SqlToken.Tokenize(Me.Text)
            ' Only text starting WITH ( @variable has a header; anything else, including a WITH
            ' that opens a CTE, gives an empty dictionary.
            If tokens.Count < 3 OrElse Not tokens(0).IsWord("WITH") OrElse
               Not tokens(1).IsSymbol("(") OrElse tokens(2).Kind <> SqlTokenKind.Variable Then Return dic
            Dim depth = 0, start = 2
            For i = 1 To tokens.Count - 1
                If tokens(i).IsSymbol("(") Then depth += 1
                If tokens(i).IsSymbol(")") Then depth -= 1
                ' A pair ends at a comma at depth 1 or at the closing parenthesis; start points at
                ' the variable and start + 2 at the first token after its =. For example, WITH (@a
                ' = 1, @b = 'x') stores @a as 1 at the comma and @b as 'x' at the parenthesis,
                ' then returns.
                If depth = 0 OrElse (depth = 1 AndAlso tokens(i).IsSymbol(",")) Then
                    dic(tokens(start).Text) = Me.Text.Substring(tokens(start + 2).Start, tokens(i).Start - tokens(start + 2).Start).ToExpression
                    start = i + 1
                End If
                ' The header ends at its closing parenthesis, and the rest of the query is not
                ' read.
                If depth = 0 Then Return dic
            Next
            Return dic
        End Function

#Region "ICronoConsulta"
        Private Function ICronoConsulta_CronoSql() As String Implements ICronoConsulta.CronoSql
            ' Returns the query in its own language, not transpiled.
            Return SydadexSql()
        End Function

        ''' <summary>The T-SQL of the query; its own text while the catalog it names is not set.</summary>
        Private ReadOnly Property ICronoConsulta_SQL As String Implements ICronoConsulta.SQL
            Get
                If CatalogName IsNot Nothing AndAlso Catalog Is Nothing Then Return SydadexSql()
                ' Transpiles with no context and joins the lines with CRLF.
                Return String.Join(vbCrLf, Transpile(Nothing))
            End Get
        End Property

        Private ReadOnly Property ISydadexConsulta_SydadexSql As String Implements ISydadexConsulta.SydadexSql
            Get
                Return SydadexSql()
            End Get
        End Property

        Public ReadOnly Property CatalogName As String Implements ISydadexConsulta.CatalogName
            Get
                ' Read from the cached parse, so it reflects the text as it was when first parsed.
                Return Parts.CatalogName
            End Get
        End Property

        Public Property Catalog As ICommonCatalog Implements ISydadexConsulta.Catalog

        Public ReadOnly Property Columns As IEnumerable(Of ISydadexColumn) Implements ISydadexConsulta.Columns
            Get
                Dim text = Me.Text
                ' Empty items are skipped; each other item becomes a SelectColumn whose expression
                ' text is cut from the original text between its first and last token, so its
                ' spacing is kept.
                Return Parts.Items.Where(Function(item) item.Count > 0).Select(
                    Function(item)
                        Dim name = ItemName(item)
                        Dim exprTokens = item
                        If item.Count >= 3 AndAlso item(1).IsSymbol("=") AndAlso item(0).IsName Then
                            ' In the name = expression form, the expression starts after the =.
                            exprTokens = item.Skip(2).ToList
                        ElseIf name IsNot Nothing AndAlso item.Count >= 2 AndAlso Not item(item.Count - 2).IsSymbol("|") Then
                            ' expression [AS] alias
                            exprTokens = item.Take(item.Count - If(item(item.Count - 2).IsWord("AS"), 2, 1)).ToList
                            ' When stripping the alias leaves nothing or a dangling dot, the whole
                            ' item is the expression; for t.Price, the name Price is part of the
                            ' expression.
                            If exprTokens.Count = 0 OrElse exprTokens.Last.IsSymbol(".") Then exprTokens = item
                        End If
                        ' CALCULATE expression: a column calculated over the other columns of the result.
                        Dim calculated = exprTokens.Count > 1 AndAlso exprTokens.First.IsWord("CALCULATE")
                        ' The CALCULATE word is dropped; a lone CALCULATE with nothing after it is
                        ' not treated as calculated.
                        If calculated Then exprTokens = exprTokens.Skip(1).ToList
                        Dim exprText = text.Substring(exprTokens.First.Start, exprTokens.Last.End - exprTokens.First.Start)
                        ' A column of a catalog query or a calculated one that does not parse is the language's syntax error.
                        Dim exp = If(calculated OrElse CatalogName IsNot Nothing, exprText.ToExpression(Catalog), exprText.TryToExpression(Catalog))
                        ' An item without a name takes its expression text as its alias.
                        Return CType(New SelectColumn With {.Alias = If(name, exprText), .Expression = exp, .IsCalculated = calculated}, ISydadexColumn)
                    End Function).ToList
            End Get
        End Property

        ''' <summary>The WHERE condition, or Nothing; that of a catalog query that does not parse is a syntax error.</summary>
        Public ReadOnly Property Predicates As IExpression Implements ISydadexConsulta.Predicates
            Get
                If CatalogName IsNot Nothing Then Return Parts.Where?.ToExpression(Catalog)
                Return Parts.Where?.TryToExpression(Catalog)
            End Get
        End Property

        ''' <summary>
        ''' These flags are read from the cached parse of the SELECT head.
        ''' </summary>
        Public ReadOnly Property IsSelectAll As Boolean Implements ISydadexConsulta.IsSelectAll
            Get
                Return Parts.All
            End Get
        End Property

        Public ReadOnly Property IsSelectDistinct As Boolean Implements ISydadexConsulta.IsSelectDistinct
            Get
                Return Parts.Distinct
            End Get
        End Property

        Public ReadOnly Property IsTop As Boolean Implements ISydadexConsulta.IsTop
            Get
                Return Parts.Top
            End Get
        End Property

        ''' <summary>
        ''' Gives 0 when there is no TOP or when its limit is not a literal integer.
        ''' </summary>
        Public ReadOnly Property TopLimit As Integer Implements ISydadexConsulta.TopLimit
            Get
                Return Parts.TopLimit
            End Get
        End Property

        Public ReadOnly Property IsPercent As Boolean Implements ISydadexConsulta.IsPercent
            Get
                Return Parts.Percent
            End Get
        End Property

        ''' <summary>The query's T-SQL with each given @variable written as its value.</summary>
        Public Function ApplyVariables(variables As IEnumerable(Of ISqlVariable), dialect As SqlDialect) As String Implements ISydadexConsulta.ApplyVariables
            Dim dic As New ExpressionDictionary
            ' A Nothing list gives no values, and Nothing entries are skipped.
            For Each v In If(variables, Enumerable.Empty(Of ISqlVariable))
                If v IsNot Nothing Then dic(v.Name) = v.Expression
            Next
            ' Each value is written into the transpiled text, which is transpiled with no context,
            ' in the given dialect.
            Return dic.ApplyValues(String.Join(vbCrLf, Transpile(Nothing)), dialect)
        End Function
#End Region
    End Class
End Namespace

Imports System.Globalization
Imports ValmeZo
Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' A parsed expression of the language: a constant, a variable (@name), a name (a column or a
    ''' business item of the catalog, or a variable written without @), an operation, a function
    ''' call, a CASE, a list or a sub-query. SydadexSql writes it back as text.
    ''' </summary>
    Public Class ExpressionNode
        Implements IExpression

        ''' <summary>
        ''' The kind decides which members a node uses. A Constant uses Constant and a Variable uses
        ''' Name. A Name uses Parts, plus Name when it carries a guid. Unary, Binary, Function, Case
        ''' and List use Op and Args. A Query uses QueryText. A Function may also use Name for
        ''' DISTINCT and QueryText for OVER.
        ''' </summary>
        Public Enum NodeKind
            Constant
            Variable
            Name
            Unary
            Binary
            [Function]
            [Case]
            List
            Query
            Star
        End Enum

        ''' <summary>
        ''' SydadexSql and Evaluate both switch on Kind. Each handles Binary in its Case Else
        ''' branch, so a node whose kind has no branch of its own is treated as a binary operator.
        ''' </summary>
        Public Property Kind As NodeKind
        ''' <summary>Operator (=, +, AND, LIKE, IN, BETWEEN, IS NULL, NOT ...) or function name.</summary>
        Public Property Op As String
        ''' <summary>Variable name, the guid of a name written [Name]|[guid], or DISTINCT of COUNT(DISTINCT x).</summary>
        Public Property Name As String
        ''' <summary>
        ''' Holds the dotted segments of a name, so t.col gives {"t", "col"}. Lookups in the
        ''' dictionary join them with dots, and lookups in a row use only the last segment. When
        ''' Name holds a guid, only the first segment is written back.
        ''' </summary>
        Public Property Parts As List(Of String)
        ''' <summary>
        ''' Holds the value of a Constant node. It is also the raw type text of CAST(x AS type) when
        ''' it sits in the second argument.
        ''' </summary>
        Public Property Constant As Object
        ''' <summary>
        ''' Holds the children in order: operator operands (BETWEEN uses three), function arguments
        ''' and list items. For CASE it holds an optional input, then WHEN/THEN pairs, then an
        ''' optional ELSE.
        ''' </summary>
        Public Property Args As New List(Of ExpressionNode)
        ''' <summary>Text of a sub-query, or the window of a function (f(x) OVER (window)).</summary>
        Public Property QueryText As String

        ''' <summary>
        ''' FromValue(5) gives a node that SydadexSql writes as 5 and that Evaluate returns as 5.
        ''' </summary>
        Public Shared Function FromValue(value As Object) As ExpressionNode
            Return New ExpressionNode With {.Kind = NodeKind.Constant, .Constant = value}
        End Function

#Region "IExpression"
        ''' <summary>
        ''' A node that is not a constant reads as Nothing. Setting the value turns the node into a
        ''' constant and clears Args, so its old children are no longer written or evaluated.
        ''' </summary>
        Public Property Value As Object Implements IExpression.Value
            Get
                Return If(Kind = NodeKind.Constant, Constant, Nothing)
            End Get
            Set(value As Object)
                Kind = NodeKind.Constant
                Constant = value
                Args.Clear()
            End Set
        End Property

        Public Property Catalog As ICatalog Implements IExpression.Catalog
        Public Property FilterType As FilterType Implements IExpression.FilterType

        ''' <summary>
        ''' No node supplies a where clause, so this is always Nothing.
        ''' </summary>
        Public ReadOnly Property WhereClause As MultiPredicateBase Implements IExpression.WhereClause
            Get
                Return Nothing
            End Get
        End Property

        Public Function VariableName() As String Implements IExpression.VariableName
            Return ExtensionesDeIExpression.NameOfVariable(Me)
        End Function

        Public Function ColumnName() As String Implements IExpression.ColumnName
            Return ExtensionesDeIExpression.NameOfColumn(Me)
        End Function
#End Region

#Region "Text"
        ''' <summary>
        ''' Binding strength used when writing text; a higher number binds tighter. OR is 1, AND 2,
        ''' NOT 3, comparisons and word tests 4, + - &amp; || 5, and * / % 6. Keys ignore case, so
        ''' "and" also finds 2.
        ''' </summary>
        Private Shared ReadOnly Precedence As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From {
            {"OR", 1}, {"AND", 2}, {"NOT", 3},
            {"=", 4}, {"<>", 4}, {"!=", 4}, {"<", 4}, {">", 4}, {"<=", 4}, {">=", 4}, {"LIKE", 4}, {"NOT LIKE", 4},
            {"IN", 4}, {"NOT IN", 4}, {"BETWEEN", 4}, {"NOT BETWEEN", 4}, {"IS NULL", 4}, {"IS NOT NULL", 4},
            {"THAT", 4}, {"NOT THAT", 4}, {"CONTAINS", 4}, {"NOT CONTAINS", 4}, {"STARTS WITH", 4}, {"NOT STARTS WITH", 4},
            {"ENDS WITH", 4}, {"NOT ENDS WITH", 4}, {"IS IN", 4}, {"IS NOT IN", 4},
            {"+", 5}, {"-", 5}, {"&", 5}, {"||", 5}, {"*", 6}, {"/", 6}, {"%", 6}}

        ''' <summary>
        ''' Prefix signs such as - or ~ and EXISTS rank 7, above every binary operator. NOT ranks 3,
        ''' and IS NULL or IS IN take 4 from the table. Operators missing from the table also rank
        ''' 7. Atoms such as constants, names, calls, lists and CASE rank 8, so they are never
        ''' parenthesised.
        ''' </summary>
        Friend ReadOnly Property Level As Integer
            Get
                Select Case Kind
                    Case NodeKind.Binary, NodeKind.Unary
                        Dim p As Integer = 0
                        If Kind = NodeKind.Unary AndAlso Op <> "NOT" AndAlso Not Op.StartsWith("IS") Then Return 7
                        Return If(Precedence.TryGetValue(Op, p), p, 7)
                    Case Else
                        Return 8
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Adds parentheses only when the child binds more loosely than the position needs. In (a +
        ''' b) * c the + child has level 5 and the * operand needs at least 6, so "(a + b)" is
        ''' written.
        ''' </summary>
        Private Function Wrap(child As ExpressionNode, minLevel As Integer) As String
            Dim s = child.SydadexSql
            Return If(child.Level < minLevel, $"({s})", s)
        End Function

        ''' <summary>The expression written as SydadexSql.</summary>
        Public Function SydadexSql() As String Implements ISydadexSql.SydadexSql
            ' Builds the text recursively from Kind, and each child writes itself the same way.
            ' ToString returns this same text.
            Select Case Kind
                Case NodeKind.Constant
                    Return Literal(Constant)
                Case NodeKind.Variable
                    Return Name
                Case NodeKind.Name
                    ' Doubling any ] inside either part lets the bracketed text be read back.
                    ' Parts(0) = "a]b" with guid g gives [a]]b]|[g].
                    If Name IsNot Nothing Then Return $"[{Parts(0).Replace("]", "]]")}]|[{Name.Replace("]", "]]")}]"
                    ' Each segment is written bare when EncloseName allows it, otherwise
                    ' bracketed, and the segments are joined with dots.
                    Return String.Join(".", Parts.Select(Function(p) EncloseName(p)))
                Case NodeKind.Star
                    Return "*"
                Case NodeKind.Query
                    Return $"({QueryText})"
                Case NodeKind.List
                    ' An ORDER BY list follows its keyword without parentheses. Any other list is
                    ' parenthesised, for example (1, 2, 3).
                    If Op = "ORDER BY" Then Return $"ORDER BY {String.Join(", ", Args.Select(Function(a) a.SydadexSql))}"
                    Return $"({String.Join(", ", Args.Select(Function(a) a.SydadexSql))})"
                Case NodeKind.Function
                    ' The target type is written from the raw Constant, not through Literal.
                    ' CAST(x AS int) therefore keeps int unquoted.
                    If Op.Equals("CAST", StringComparison.OrdinalIgnoreCase) AndAlso Args.Count = 2 AndAlso Args(1).Kind = NodeKind.Constant Then
                        Return $"{Op}({Args(0).SydadexSql} AS {Args(1).Constant})"
                    End If
                    ' The ORDER BY of f(x ORDER BY y) follows the arguments without a comma.
                    Dim argsText = String.Concat(Args.Select(Function(a, i) If(i = 0, "", If(a.Op = "ORDER BY", " ", ", ")) & a.SydadexSql))
                    ' Writes Op, then DISTINCT when Name says so, then the arguments. An OVER
                    ' clause is added only when QueryText is set, giving for example
                    ' COUNT(DISTINCT x) or SUM(x) OVER (PARTITION BY y).
                    Return $"{Op}({If(Name = "DISTINCT", "DISTINCT ", "")}{argsText}){If(QueryText Is Nothing, "", $" OVER ({QueryText})")}"
                Case NodeKind.Case
                    ' Without an input, Args {a, 1, b, 2, 0} are written as CASE WHEN a THEN 1
                    ' WHEN b THEN 2 ELSE 0 END. The pairs are consumed two at a time after the
                    ' optional input.
                    Dim sb As New System.Text.StringBuilder("CASE")
                    Dim i = 0
                    If Args.Count Mod 2 = 0 Then
                        ' An odd count means CASE input WHEN ...; the input comes first.
                    End If
                    If Op = "CASE INPUT" Then sb.Append(" " & Args(0).SydadexSql) : i = 1
                    While i + 1 < Args.Count
                        sb.Append($" WHEN {Args(i).SydadexSql} THEN {Args(i + 1).SydadexSql}")
                        i += 2
                    End While
                    ' An argument left over after the pairs becomes the ELSE branch.
                    If i < Args.Count Then sb.Append($" ELSE {Args(i).SydadexSql}")
                    sb.Append(" END")
                    Return sb.ToString
                Case NodeKind.Unary
                    Select Case Op
                        Case "IS NULL", "IS NOT NULL"
                            ' The operand is wrapped below level 5. a + b IS NULL stays bare,
                            ' while a comparison operand is written (a = b) IS NULL.
                            Return $"{Wrap(Args(0), 5)} {Op}"
                        Case "NOT"
                            ' Only AND and OR rank below 3, so NOT (a OR b) keeps its parentheses
                            ' while NOT a = b is written without them.
                            Return $"NOT {Wrap(Args(0), 3)}"
                        Case "EXISTS", "IS IN", "IS NOT IN"
                            ' The operand is written as it is; a sub-query operand already brings
                            ' its own parentheses.
                            Return $"{Op} {Args(0).SydadexSql}"
                        Case "DESC"
                            Return $"{Args(0).SydadexSql} DESC"
                        Case Else
                            ' Other prefix operators attach with no space and wrap any operator
                            ' operand, for example -(a + b).
                            Return $"{Op}{Wrap(Args(0), 7)}"
                    End Select
                Case Else
                    Dim lvl = Level
                    Select Case Op
                        Case "BETWEEN", "NOT BETWEEN"
                            ' Each operand is wrapped below level 5, so a + 1 BETWEEN 0 AND 10
                            ' needs no parentheses, but a comparison used as an operand gets them.
                            Return $"{Wrap(Args(0), 5)} {Op} {Wrap(Args(1), 5)} AND {Wrap(Args(2), 5)}"
                        Case "IN", "NOT IN", "THAT", "NOT THAT", "CONTAINS", "NOT CONTAINS", "STARTS WITH", "NOT STARTS WITH", "ENDS WITH", "NOT ENDS WITH"
                            Dim right = Args(1)
                            ' The right side always ends up in parentheses. A list or sub-query
                            ' supplies its own, and any other node gets them added, as in x IN
                            ' (@list).
                            Return $"{Wrap(Args(0), 5)} {Op} {If(right.Kind = NodeKind.List OrElse right.Kind = NodeKind.Query, right.SydadexSql, "(" & right.SydadexSql & ")")}"
                        ' The left operand needs at least this level (5 for comparisons) and the
                        ' right one level more. (a - b) - c is therefore written a - b - c, while
                        ' a - (b - c) keeps its parentheses.
                        Case Else
                            ' A comparison keeps the parentheses of a comparison on its left, (a = b) = TRUE: SQL does not chain them.
                            Return $"{Wrap(Args(0), If(lvl = 4, 5, lvl))} {Op} {Wrap(Args(1), lvl + 1)}"
                    End Select
            End Select
        End Function

        ''' <summary>
        ''' A segment stays bare when it starts with a letter, _ or #, holds only letters, digits,
        ''' _, $ or #, and is not reserved. Order_1 stays bare. "my col", "2x" and an empty segment
        ''' go through Identifier.Bracket.
        ''' </summary>
        Private Shared Function EncloseName(p As String) As String
            If p.Length > 0 AndAlso (Char.IsLetter(p(0)) OrElse p(0) = "_"c OrElse p(0) = "#"c) AndAlso p.All(Function(c) Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "$"c OrElse c = "#"c) AndAlso Not ExpressionParser.IsReserved(p) Then Return p
            Return Identifier.Bracket(p)
        End Function

        ''' <summary>The literal of a value: NULL, 'text', numbers invariant, TRUE/FALSE, dates as text.</summary>
        Friend Shared Function Literal(value As Object) As String
            ' The tests run in order and the first match wins. Nothing and DBNull both give NULL.
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return "NULL"
            If TypeOf value Is Boolean Then Return If(CBool(value), "TRUE", "FALSE")
            ' Single quotes are doubled inside the quoted text, so O'Neil becomes 'O''Neil'.
            If TypeOf value Is String OrElse TypeOf value Is Char Then Return "'" & value.ToString.Replace("'", "''") & "'"
            ' A value at midnight is written as date only (yyyy-MM-dd); any other time adds
            ' THH:mm:ss.fff. The invariant culture keeps the digits and separators independent of
            ' the current culture.
            If TypeOf value Is Date Then Return "'" & CDate(value).ToString(If(CDate(value).TimeOfDay = TimeSpan.Zero, "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss.fff"), CultureInfo.InvariantCulture) & "'"
            ' Enums are tested before IFormattable, which they also implement. They are therefore
            ' written as their quoted member name, not a number.
            If TypeOf value Is [Enum] Then Return "'" & value.ToString & "'"
            ' Numbers use the invariant culture, so 1.5 is never written as 1,5.
            If TypeOf value Is IFormattable Then Return DirectCast(value, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
            If TypeOf value Is IO.FileSystemInfo Then Return "'" & DirectCast(value, IO.FileSystemInfo).FullName.Replace("'", "''") & "'"
            ' A sequence becomes a parenthesised list of each item's literal, built recursively,
            ' so {1, "a"} gives (1, 'a').
            If TypeOf value Is IEnumerable AndAlso Not TypeOf value Is String Then
                Return "(" & String.Join(", ", DirectCast(value, IEnumerable).Cast(Of Object).Select(Function(v) Literal(v))) & ")"
            End If
            ' Any other object is quoted through its ToString, with single quotes doubled.
            Return "'" & value.ToString.Replace("'", "''") & "'"
        End Function

        Public Overrides Function ToString() As String
            Return SydadexSql()
        End Function
#End Region

#Region "Evaluate"
        ''' <summary>
        ''' The value of the expression. Variables and names are looked up in dic; sub-queries run
        ''' through queryExecutor; names not in dic are looked up in row when there is one.
        ''' </summary>
        Public Function Evaluate(dic As ExpressionDictionary, queryExecutor As Func(Of ISydadexConsulta, DataTable), row As DataRow, depth As Integer) As Object
            ' depth counts nested evaluation steps. Past 64, evaluation throws with this node's
            ' text, which stops cycles such as dictionary entries that refer to each other.
            If depth > 64 Then Throw New SydadexException($"{Language.Literals.ThereIsASyntaxError} {SydadexSql()}")
            Select Case Kind
                Case NodeKind.Constant
                    Return Constant
                Case NodeKind.Variable, NodeKind.Name
                    ' A variable is looked up by its Name as written; a name is looked up by its
                    ' parts joined with dots, such as t.col.
                    Dim key = If(Kind = NodeKind.Variable, Name, String.Join(".", Parts))
                    Dim found = dic?.Find(key)
                    If found IsNot Nothing Then
                        ' An entry that is this very node would evaluate itself again, so Nothing
                        ' is returned instead.
                        If found Is Me Then Return Nothing
                        Return ExtensionesDeIExpression.EvaluateExpression(found, dic, queryExecutor, row, depth + 1)
                    End If
                    If row IsNot Nothing Then
                        ' In the row, a variable uses its name without the leading @ and a dotted
                        ' name uses only its last segment. Both @qty and t.qty read column qty.
                        Dim col = If(Kind = NodeKind.Variable, Name.TrimStart("@"c), Parts.Last)
                        If row.Table.Columns.Contains(col) Then Return row(col)
                    End If
                    ' A bare word that names nothing is the word itself (Text="Hello" in a CML
                    ' attribute); @variables and dotted names must exist.
                    If Kind = NodeKind.Name AndAlso Parts.Count = 1 Then Return Parts(0)
                    ' A variable or dotted name found neither in dic nor in the row throws,
                    ' quoting the key it looked for.
                    Throw New SydadexException(String.Format(Language.Literals.UndefinedVariableInDictionaryKeyColonParameterBetweenParentheses, key))
                Case NodeKind.Star
                    Return SelectAll.Value
                Case NodeKind.List
                    ' A list evaluates to a List of its items, and any sub-query item is reduced
                    ' to its first cell.
                    Return Args.Select(Function(a) a.EvaluateCell(dic, queryExecutor, row, depth + 1)).ToList
                Case NodeKind.Query
                    ' Returns the whole DataTable. Callers that need a single value go through
                    ' EvaluateCell.
                    Return RunQuery(queryExecutor)
                Case NodeKind.Case
                    Return EvaluateCase(dic, queryExecutor, row, depth)
                Case NodeKind.Function
                    ' The function receives this node and the same depth; depth is not incremented
                    ' here.
                    Return ExpressionFunctions.Invoke(Me, dic, queryExecutor, row, depth)
                Case NodeKind.Unary
                    Return EvaluateUnary(dic, queryExecutor, row, depth)
                Case Else
                    Return EvaluateBinary(dic, queryExecutor, row, depth)
            End Select
        End Function

        ''' <summary>The value of a part of an expression: a sub-query there stands for its first cell, (SELECT count(*) FROM t) = 3.</summary>
        Friend Function EvaluateCell(dic As ExpressionDictionary, queryExecutor As Func(Of ISydadexConsulta, DataTable), row As DataRow,
                                     depth As Integer) As Object
            Dim v = Evaluate(dic, queryExecutor, row, depth)
            Return If(TypeOf v Is DataTable, DirectCast(v, DataTable).FirstCellOrDefault(), v)
        End Function

        Friend Function RunQuery(queryExecutor As Func(Of ISydadexConsulta, DataTable)) As DataTable
            ' Sub-queries can only run through an executor. Without one, this throws with the
            ' query text.
            If queryExecutor Is Nothing Then Throw New SydadexException($"{Language.Literals.ThereIsASyntaxError} ({QueryText})")
            ' The query text is turned into an ISydadexConsulta by CreateFrom and handed to the
            ' executor.
            Dim q = TryCast(GetType(ISydadexConsulta).CreateFrom(QueryText, Nothing), ISydadexConsulta)
            Return queryExecutor(q)
        End Function

        ''' <summary>
        ''' WHEN branches are tested in order, and evaluation stops at the first match, so later
        ''' branches are never evaluated. No match and no ELSE gives Nothing.
        ''' </summary>
        Private Function EvaluateCase(dic As ExpressionDictionary, q As Func(Of ISydadexConsulta, DataTable), row As DataRow, depth As Integer) As Object
            Dim i = 0
            Dim input As Object = Nothing
            Dim hasInput = Op = "CASE INPUT"
            If hasInput Then
                ' The input is evaluated once, before any WHEN test.
                input = Args(0).EvaluateCell(dic, q, row, depth + 1)
                i = 1
            End If
            While i + 1 < Args.Count
                Dim w = Args(i).EvaluateCell(dic, q, row, depth + 1)
                ' With an input, a branch matches by ValuesEqual, but never when the input is
                ' NULL. CASE 2 WHEN '2' THEN 'b' gives 'b' because the text converts to a number.
                ' Without an input, each WHEN is read through ToBool.
                If If(hasInput, Not IsNull(input) AndAlso ValuesEqual(input, w), ToBool(w)) Then Return Args(i + 1).EvaluateCell(dic, q, row, depth + 1)
                i += 2
            End While
            Return If(i < Args.Count, Args(i).EvaluateCell(dic, q, row, depth + 1), Nothing)
        End Function

        Private Function EvaluateUnary(dic As ExpressionDictionary, q As Func(Of ISydadexConsulta, DataTable), row As DataRow, depth As Integer) As Object
            Select Case Op
                Case "EXISTS"
                    Dim dt = Args(0).RunQuery(q)
                    ' True when the sub-query returns at least one row; a Nothing table counts as
                    ' False.
                    Return dt IsNot Nothing AndAlso dt.Rows.Count > 0
                Case "IS IN", "IS NOT IN"
                    ' The rows of a catalog item: only a catalog query can answer it.
                    Throw New SydadexException($"{Language.Literals.ThereIsASyntaxError} {SydadexSql()}")
                Case Else
                    Dim v = Args(0).EvaluateCell(dic, q, row, depth + 1)
                    Select Case Op
                        ' NULL stays unknown. Otherwise the value is negated through ToBool, so
                        ' NOT 'no' gives True.
                        Case "NOT" : Return If(IsNull(v), Nothing, CObj(Not ToBool(v)))
                        Case "IS NULL" : Return IsNull(v)
                        Case "IS NOT NULL" : Return Not IsNull(v)
                        ' Computed as 0 - v, so the result follows the type rules of Arithmetic.
                        ' -5 stays an Integer and -2.5 stays a Double.
                        Case "-" : Return If(IsNull(v), Nothing, Arithmetic("-", 0, v))
                        ' Gives the bitwise complement of the value as a Long, so ~5 gives -6.
                        Case "~" : Return If(IsNull(v), Nothing, CObj(Not CLng(v)))
                        ' Any other prefix, such as +, returns the operand unchanged.
                        Case Else : Return v
                    End Select
            End Select
        End Function

        Private Function EvaluateBinary(dic As ExpressionDictionary, q As Func(Of ISydadexConsulta, DataTable), row As DataRow, depth As Integer) As Object
            Dim opU = Op.ToUpperInvariant
            ' Three-valued AND: a known False on either side wins even against NULL, and the right
            ' side is skipped when the left is False. NULL AND FALSE gives False, while NULL AND
            ' TRUE gives Nothing.
            If opU = "AND" Then
                Dim a = Args(0).Evaluate(dic, q, row, depth + 1)
                If Not IsNull(a) AndAlso Not ToBool(a) Then Return False
                Dim b = Args(1).Evaluate(dic, q, row, depth + 1)
                If Not IsNull(b) AndAlso Not ToBool(b) Then Return False
                Return If(IsNull(a) OrElse IsNull(b), Nothing, CObj(True))
            End If
            ' OR mirrors AND: a known True wins. NULL OR TRUE gives True, while NULL OR FALSE
            ' gives Nothing.
            If opU = "OR" Then
                Dim a = Args(0).Evaluate(dic, q, row, depth + 1)
                If Not IsNull(a) AndAlso ToBool(a) Then Return True
                Dim b = Args(1).Evaluate(dic, q, row, depth + 1)
                If Not IsNull(b) AndAlso ToBool(b) Then Return True
                Return If(IsNull(a) OrElse IsNull(b), Nothing, CObj(False))
            End If
            ' The left side is evaluated once, as a single cell, for every remaining operator.
            Dim l = Args(0).EvaluateCell(dic, q, row, depth + 1)
            Select Case opU
                Case "IN", "NOT IN"
                    Dim values As IEnumerable(Of Object)
                    ' A sub-query supplies the first column of every row it returns. Otherwise a
                    ' list or other sequence supplies its items, and a single value becomes a
                    ' one-item set.
                    If Args(1).Kind = NodeKind.Query Then
                        Dim dt = Args(1).RunQuery(q)
                        values = dt.Rows.Cast(Of DataRow).Select(Function(r) r(0)).ToList
                    Else
                        Dim r = Args(1).Evaluate(dic, q, row, depth + 1)
                        values = If(TypeOf r Is IEnumerable AndAlso Not TypeOf r Is String, DirectCast(r, IEnumerable).Cast(Of Object), {r})
                    End If
                    ' A NULL on the left is unknown; the right side has already been evaluated by
                    ' this point. 3 IN (1, 3) gives True and 2 IN (1, 3) gives False.
                    If IsNull(l) Then Return Nothing
                    Dim found = values.Any(Function(v) ValuesEqual(l, v))
                    ' Not found among values with a NULL is unknown, as in SQL: 3 NOT IN (1, NULL) is NULL.
                    If Not found AndAlso values.Any(AddressOf IsNull) Then Return Nothing
                    Return If(opU = "IN", found, Not found)
                ' NULL items are skipped here, so unlike IN they never make the result unknown.
                ' 'Hello' STARTS WITH ('x', 'he') gives True, since matching ignores case.
                Case "CONTAINS", "NOT CONTAINS", "STARTS WITH", "NOT STARTS WITH", "ENDS WITH", "NOT ENDS WITH"
                    ' True when the text meets any of the values.
                    Dim r = Args(1).Evaluate(dic, q, row, depth + 1)
                    Dim values = If(TypeOf r Is IEnumerable AndAlso Not TypeOf r Is String, DirectCast(r, IEnumerable).Cast(Of Object), {r})
                    If IsNull(l) Then Return Nothing
                    Dim s = ToText(l)
                    ' Removing "NOT " lets one test serve both forms; the negation is applied at
                    ' the end.
                    Dim baseOp = opU.Replace("NOT ", "")
                    Dim found = values.Where(Function(v) Not IsNull(v)).Any(
                        Function(v)
                            Dim x = ToText(v)
                            If baseOp = "CONTAINS" Then Return s.IndexOf(x, StringComparison.OrdinalIgnoreCase) >= 0
                            If baseOp = "STARTS WITH" Then Return s.StartsWith(x, StringComparison.OrdinalIgnoreCase)
                            Return s.EndsWith(x, StringComparison.OrdinalIgnoreCase)
                        End Function)
                    Return If(opU.StartsWith("NOT "), Not found, found)
                Case "THAT", "NOT THAT"
                    ' Filters catalog items: only a catalog query can answer it.
                    Throw New SydadexException($"{Language.Literals.ThereIsASyntaxError} {SydadexSql()}")
                ' Both bounds are inclusive and compared through Compare, so 5 BETWEEN 1 AND 5
                ' gives True. Any NULL among the three values gives Nothing.
                Case "BETWEEN", "NOT BETWEEN"
                    Dim lo = Args(1).EvaluateCell(dic, q, row, depth + 1)
                    Dim hi = Args(2).EvaluateCell(dic, q, row, depth + 1)
                    If IsNull(l) OrElse IsNull(lo) OrElse IsNull(hi) Then Return Nothing
                    Dim inside = Compare(l, lo) >= 0 AndAlso Compare(l, hi) <= 0
                    Return If(opU = "BETWEEN", inside, Not inside)
            End Select
            ' The right side is evaluated only for the operators handled from here on.
            Dim r2 = Args(1).EvaluateCell(dic, q, row, depth + 1)
            Select Case opU
                ' == is accepted as =. Equality goes through Compare, so 1 = '1' and 'a' = 'A' are
                ' both True.
                Case "=", "=="
                    If IsNull(l) OrElse IsNull(r2) Then Return Nothing
                    Return ValuesEqual(l, r2)
                Case "<>", "!="
                    If IsNull(l) OrElse IsNull(r2) Then Return Nothing
                    Return Not ValuesEqual(l, r2)
                Case "<", ">", "<=", ">="
                    If IsNull(l) OrElse IsNull(r2) Then Return Nothing
                    Dim c = Compare(l, r2)
                    ' Maps the sign of Compare to the operator; for example, 2 <= 2 gives c = 0
                    ' and so True.
                    Return If(opU = "<", c < 0, If(opU = ">", c > 0, If(opU = "<=", c <= 0, c >= 0)))
                Case "LIKE", "NOT LIKE"
                    If IsNull(l) OrElse IsNull(r2) Then Return Nothing
                    ' Both sides are matched as text, so 'abc' LIKE 'a%' gives True and 'abc' LIKE
                    ' 'a_' gives False.
                    Dim m = LikeMatch(ToText(l), ToText(r2))
                    Return If(opU = "LIKE", m, Not m)
                Case "&", "||"
                    ' || of NULL is NULL, as in SQL; & joins NULL as an empty text.
                    If opU = "||" AndAlso (IsNull(l) OrElse IsNull(r2)) Then Return Nothing
                    ' Numbers are joined in invariant text, so 1 & 2 gives "12".
                    Return ToText(l) & ToText(r2)
                Case Else
                    If IsNull(l) OrElse IsNull(r2) Then Return Nothing
                    ' Text on either side makes + concatenate, so '2' + 3 gives "23", not 5.
                    If opU = "+" AndAlso (TypeOf l Is String OrElse TypeOf r2 Is String) Then Return ToText(l) & ToText(r2)
                    ' Every other operator goes to Arithmetic, which throws for an operator it
                    ' does not know.
                    Return Arithmetic(opU, l, r2)
            End Select
        End Function
#End Region

#Region "Values"
        ''' <summary>
        ''' Nothing and DBNull count as the same NULL throughout evaluation.
        ''' </summary>
        Friend Shared Function IsNull(v As Object) As Boolean
            Return v Is Nothing OrElse TypeOf v Is DBNull
        End Function

        ''' <summary>
        ''' Text is trimmed and compared without case: true, t, yes, y, on and 1 are True, while
        ''' false, f, no, n, off, 0 and empty are False. Numbers are True when not zero. NULL is
        ''' False. Any other value, including text such as "maybe" or "2", is True.
        ''' </summary>
        Friend Shared Function ToBool(v As Object) As Boolean
            If IsNull(v) Then Return False
            If TypeOf v Is Boolean Then Return CBool(v)
            If TypeOf v Is String Then
                Dim s = CStr(v).Trim
                If {"true", "t", "yes", "y", "on", "1"}.Contains(s.ToLowerInvariant) Then Return True
                If {"false", "f", "no", "n", "off", "0", ""}.Contains(s.ToLowerInvariant) Then Return False
            End If
            If IsNumber(v) Then Return Convert.ToDouble(v, CultureInfo.InvariantCulture) <> 0
            Return True
        End Function

        ''' <summary>
        ''' NULL becomes empty text, and formattable values use the invariant culture.
        ''' </summary>
        Friend Shared Function ToText(v As Object) As String
            If IsNull(v) Then Return String.Empty
            If TypeOf v Is IFormattable Then Return DirectCast(v, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
            Return v.ToString
        End Function

        ''' <summary>
        ''' Covers the numeric primitive types only; Boolean and Char are not numbers here.
        ''' </summary>
        Friend Shared Function IsNumber(v As Object) As Boolean
            Return TypeOf v Is Byte OrElse TypeOf v Is SByte OrElse TypeOf v Is Short OrElse TypeOf v Is UShort OrElse TypeOf v Is Integer OrElse
                   TypeOf v Is UInteger OrElse TypeOf v Is Long OrElse TypeOf v Is ULong OrElse TypeOf v Is Single OrElse TypeOf v Is Double OrElse TypeOf v Is Decimal
        End Function

        ''' <summary>
        ''' ULong is not in this list. A ULong operand therefore takes the Decimal path in
        ''' Arithmetic, and the result stays a Decimal.
        ''' </summary>
        Private Shared Function IsIntegral(v As Object) As Boolean
            Return TypeOf v Is Byte OrElse TypeOf v Is SByte OrElse TypeOf v Is Short OrElse TypeOf v Is UShort OrElse TypeOf v Is Integer OrElse TypeOf v Is UInteger OrElse TypeOf v Is Long
        End Function

        ''' <summary>
        ''' A number whose conversion to Decimal overflows, such as the Double 1e300, reports
        ''' failure. Text parses with the Float style and invariant culture, so "1.5e3" gives 1500
        ''' and "1,5" fails. Booleans give 1 or 0.
        ''' </summary>
        Private Shared Function TryNumber(v As Object, ByRef d As Decimal) As Boolean
            If IsNumber(v) Then
                Try
                    d = Convert.ToDecimal(v, CultureInfo.InvariantCulture) : Return True
                Catch ex As OverflowException
                    Return False
                End Try
            End If
            If TypeOf v Is String Then Return Decimal.TryParse(CStr(v), NumberStyles.Float, CultureInfo.InvariantCulture, d)
            If TypeOf v Is Boolean Then d = If(CBool(v), 1D, 0D) : Return True
            Return False
        End Function

        ''' <summary>
        ''' Two NULLs are equal and a single NULL is not. IN and CASE rely on this, while = returns
        ''' Nothing on NULL before it gets here.
        ''' </summary>
        Friend Shared Function ValuesEqual(a As Object, b As Object) As Boolean
            If IsNull(a) OrElse IsNull(b) Then Return IsNull(a) AndAlso IsNull(b)
            Return Compare(a, b) = 0
        End Function

        ''' <summary>
        ''' Numbers are compared first when either side is a number and both convert, so 10 compared
        ''' with "9" gives 10 &gt; 9. Two strings "10" and "9" fall through to text order, where
        ''' "10" &lt; "9". Dates and Booleans come next, and text comparison ignores case.
        ''' </summary>
        Friend Shared Function Compare(a As Object, b As Object) As Integer
            Dim x, y As Decimal
            If (IsNumber(a) OrElse IsNumber(b)) AndAlso TryNumber(a, x) AndAlso TryNumber(b, y) Then Return x.CompareTo(y)
            If TypeOf a Is Date OrElse TypeOf b Is Date Then
                Dim da, db As Date
                If TryDate(a, da) AndAlso TryDate(b, db) Then Return da.CompareTo(db)
            End If
            If TypeOf a Is Boolean OrElse TypeOf b Is Boolean Then Return ToBool(a).CompareTo(ToBool(b))
            Return String.Compare(ToText(a), ToText(b), StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' A DateTimeOffset gives its DateTime, so the offset is dropped. Any other value is parsed
        ''' from its invariant text.
        ''' </summary>
        Friend Shared Function TryDate(v As Object, ByRef d As Date) As Boolean
            If TypeOf v Is Date Then d = CDate(v) : Return True
            If TypeOf v Is DateTimeOffset Then d = DirectCast(v, DateTimeOffset).DateTime : Return True
            Return Date.TryParse(ToText(v), CultureInfo.InvariantCulture, DateTimeStyles.None, d)
        End Function

        ''' <summary>
        ''' A Date plus or minus a number adds that many days, fractions included, so + 1.5 adds a
        ''' day and twelve hours. A Date minus a Date gives the difference in days as a Double.
        ''' </summary>
        Friend Shared Function Arithmetic(op As String, a As Object, b As Object) As Object
            If TypeOf a Is Date AndAlso IsNumber(b) AndAlso (op = "+" OrElse op = "-") Then
                Return CDate(a).AddDays(If(op = "+", 1, -1) * Convert.ToDouble(b, CultureInfo.InvariantCulture))
            End If
            If TypeOf a Is Date AndAlso TypeOf b Is Date AndAlso op = "-" Then Return (CDate(a) - CDate(b)).TotalDays
            Dim x, y As Decimal
            ' Both sides must convert to Decimal; text such as 'abc' throws with both values and
            ' the operator.
            If Not TryNumber(a, x) OrElse Not TryNumber(b, y) Then Throw New SydadexException($"{Language.Literals.ThereIsASyntaxError} {ToText(a)} {op} {ToText(b)}")
            Dim r As Decimal
            Select Case op
                Case "+" : r = x + y
                Case "-" : r = x - y
                Case "*" : r = x * y
                Case "/"
                    ' Two integer types divide with truncation toward zero and return a Long: 7 /
                    ' 2 gives 3 and -7 / 2 gives -3. A zero divisor throws the
                    ' DivideByZeroException of Decimal division.
                    If IsIntegral(a) AndAlso IsIntegral(b) Then
                        ' Integer division, as in SQL.
                        Return CLng(Math.Truncate(x / y))
                    End If
                    r = x / y
                ' The remainder takes the sign of the dividend: 7 % 3 gives 1 and -7 % 3 gives -1.
                Case "%" : r = x - y * Math.Truncate(x / y)
                Case Else : Throw New SydadexException($"{Language.Literals.ThereIsASyntaxError} {op}")
            End Select
            ' Two integer types give an Integer when the result fits and neither side is a Long,
            ' otherwise a Long, so Integer 2147483647 + 1 gives Long 2147483648. A Double or
            ' Single on either side gives a Double. Anything else, such as '3' * 2, gives the
            ' Decimal 6.
            If IsIntegral(a) AndAlso IsIntegral(b) Then
                If r >= Integer.MinValue AndAlso r <= Integer.MaxValue AndAlso Not (TypeOf a Is Long OrElse TypeOf b Is Long) Then Return CInt(r)
                Return CLng(r)
            End If
            If TypeOf a Is Double OrElse TypeOf b Is Double OrElse TypeOf a Is Single OrElse TypeOf b Is Single Then Return CDbl(r)
            Return r
        End Function

        ''' <summary>
        ''' Turns a LIKE pattern into an anchored regex that ignores case. % becomes any run, _ a
        ''' single character and [...] a set, and every other character is escaped, so a_c% gives
        ''' ^a.c.*$. Singleline lets % and _ also match line breaks.
        ''' </summary>
        Friend Shared Function LikeMatch(text As String, pattern As String) As Boolean
            Dim sb As New System.Text.StringBuilder("^")
            Dim i = 0
            While i < pattern.Length
                Dim c = pattern(i)
                Select Case c
                    Case "%"c : sb.Append(".*")
                    Case "_"c : sb.Append(".")
                    Case "["c
                        Dim e = pattern.IndexOf("]"c, i + 1)
                        If e > i Then
                            Dim inner = pattern.Substring(i + 1, e - i - 1)
                            ' The set's contents are escaped, with a leading ^ kept as negation,
                            ' so [^0-9] matches any character that is not a digit.
                            If inner.StartsWith("^") Then inner = "^" & System.Text.RegularExpressions.Regex.Escape(inner.Substring(1)) Else inner = System.Text.RegularExpressions.Regex.Escape(inner)
                            sb.Append("[" & inner.Replace("\-", "-") & "]")
                            ' Moves to the closing ], which the step at the end of the loop then
                            ' passes.
                            i = e
                        Else
                            ' A [ with no closing ] is matched as a plain character.
                            sb.Append("\[")
                        End If
                    Case Else : sb.Append(System.Text.RegularExpressions.Regex.Escape(c.ToString))
                End Select
                i += 1
            End While
            sb.Append("$")
            Return System.Text.RegularExpressions.Regex.IsMatch(text, sb.ToString, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline)
        End Function
#End Region

    End Class
End Namespace

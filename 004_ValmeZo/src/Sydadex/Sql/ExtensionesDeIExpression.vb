Imports System.Runtime.CompilerServices
Imports ValmeZo
Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' What an expression is and what it is worth, for any IExpression: parsed nodes, the
    ''' SydadexExpression of queries and filters, and typed expressions.
    ''' </summary>
    Public Module ExtensionesDeIExpression

        ''' <summary>An expression for a value: itself when it is one, a constant otherwise.</summary>
        Public Function AsExpression(value As Object) As IExpression
            ' An IExpression passes through unchanged, so a value that already is an expression is
            ' never wrapped a second time as a constant.
            If TypeOf value Is IExpression Then Return DirectCast(value, IExpression)
            Return ExpressionNode.FromValue(value)
        End Function

        ''' <summary>A constant expression of the text as it is (not parsed), as CronoConvert.CreateExpression.</summary>
        <Extension>
        Public Function CreateExpression(value As String) As IExpression
            ' The text goes to AsExpression as an Object, so it reaches ExpressionNode.FromValue
            ' as a plain value; a text such as a+b stays that text and is not read as a sum.
            Return AsExpression(value)
        End Function

        <Extension>
        Public Function CreateExpression(value As Long) As IExpression
            Return AsExpression(value)
        End Function

        ''' <summary>
        ''' The parsed form of any expression: a node as it is, the inner expression of a typed or
        ''' wrapped one, a constant for a plain value, or its SydadexSql parsed.
        ''' </summary>
        Friend Function NodeOf(exp As IExpression) As ExpressionNode
            ' Nothing maps to Nothing, and EvaluateExpression checks for it instead of
            ' dereferencing.
            If exp Is Nothing Then Return Nothing
            If TypeOf exp Is ExpressionNode Then Return DirectCast(exp, ExpressionNode)
            ' A typed expression hands over to its inner expression; when it has none, its
            ' ObjectValue becomes a constant node.
            If TypeOf exp Is IExpressionOfValue Then
                Dim inner = DirectCast(exp, IExpressionOfValue).Expression
                If inner Is Nothing Then Return ExpressionNode.FromValue(DirectCast(exp, IExpressionOfValue).ObjectValue)
                ' The identity check stops a typed expression whose Expression is itself from
                ' recursing forever; such an expression falls through to the checks below and, at
                ' the end, to parsing its SydadexSql.
                If inner IsNot exp Then Return NodeOf(inner)
            End If
            ' For a SydadexExpression the Value picks the node, in this order: a nested
            ' expression, the select-all marker, a catalog item, and then a plain value when there
            ' is no WHERE clause.
            If TypeOf exp Is SydadexExpression Then
                Dim v = exp.Value
                ' The v IsNot exp test stops the same self-recursion for a value that points back
                ' at its own expression.
                If TypeOf v Is IExpression AndAlso v IsNot exp Then Return NodeOf(DirectCast(v, IExpression))
                If v Is SelectAll.Value Then Return New ExpressionNode With {.Kind = ExpressionNode.NodeKind.Star}
                ' The catalog item becomes a one-part Name node that carries the expression's
                ' catalog, so later name lookups on the node have a catalog to search.
                If TypeOf v Is IBusinessItem Then Return New ExpressionNode With {.Kind = ExpressionNode.NodeKind.Name, .Parts = New List(Of String) From {DirectCast(v, IBusinessItem).Name}, .Catalog = exp.Catalog}
                ' An expression with a non-empty WHERE clause is not reduced to its value alone;
                ' it falls through to parsing its SydadexSql.
                If exp.WhereClause Is Nothing OrElse DirectCast(exp, SydadexExpression).WhereClauseIsNullOrEmpty Then Return ExpressionNode.FromValue(v)
            End If
            ' Every other case parses the SQL text. TryNodeOf turns a SyntaxErrorException from
            ' this into Nothing, while direct callers of NodeOf let it propagate.
            Dim n = ExpressionParser.Parse(exp.SydadexSql)
            ' The parsed node takes the catalog of the expression, so name lookups on the node
            ' keep working.
            n.Catalog = exp.Catalog
            Return n
        End Function

#Region "Evaluate"
        ''' <summary>
        ''' All the Evaluate overloads share this entry. Each public overload starts depth at 0 and
        ''' passes it on to the node's own Evaluate.
        ''' </summary>
        Friend Function EvaluateExpression(exp As IExpression, dic As ExpressionDictionary, queryExecutor As Func(Of ISydadexConsulta, DataTable), row As DataRow, depth As Integer) As Object
            Dim n = NodeOf(exp)
            If n Is Nothing Then Return Nothing
            Return n.Evaluate(dic, queryExecutor, row, depth)
        End Function

        ''' <summary>
        ''' The value of the expression, with the variables of dic and the sub-queries run by
        ''' queryExecutor; names missing from dic are read from row when one is given.
        ''' </summary>
        <Extension>
        Public Function Evaluate(exp As IExpression, dic As ExpressionDictionary, Optional queryExecutor As Func(Of ISydadexConsulta, DataTable) = Nothing, Optional catalog As ICatalog = Nothing, Optional row As DataRow = Nothing) As Object
            Return EvaluateExpression(exp, dic, queryExecutor, row, 0)
        End Function

        ''' <summary>The value of an expression that needs no variables.</summary>
        <Extension>
        Public Function Evaluate(exp As IExpression) As Object
            ' No dictionary, query executor or row is passed, so the result depends only on the
            ' expression itself.
            Return EvaluateExpression(exp, Nothing, Nothing, Nothing, 0)
        End Function

        ''' <summary>The value converted to T (Nothing gives the default of T).</summary>
        <Extension>
        Public Function Evaluate(Of T)(exp As IExpression, Optional dic As ExpressionDictionary = Nothing) As T
            ' A Nothing expression returns Nothing, which as T is the default of T: 0 for Integer
            ' and Nothing for a class.
            If exp Is Nothing Then Return Nothing
            ' The evaluated value goes through ConvertValue, so the text "12" can come back as the
            ' Integer 12.
            Return ConvertValue(Of T)(EvaluateExpression(exp, dic, Nothing, Nothing, 0))
        End Function

        ''' <summary>
        ''' A value as T: numbers, booleans, dates, enums and texts between them, files and
        ''' folders from their paths, lists of texts from lists.
        ''' </summary>
        Public Function ConvertValue(Of T)(value As Object) As T
            ' This overload calls the Type-based one and casts the result back. For T Integer and
            ' a null value, the null branch there already gives 0.
            Return CType(ConvertValue(value, GetType(T)), T)
        End Function

        Public Function ConvertValue(value As Object, target As Type) As Object
            ' A value that ExpressionNode.IsNull counts as null becomes the default of the target:
            ' a new zero instance for value types and Nothing otherwise. Activator.CreateInstance
            ' of a Nullable type such as Integer? gives Nothing.
            If ExpressionNode.IsNull(value) Then Return If(target.IsValueType, Activator.CreateInstance(target), Nothing)
            ' A value that already has the target type comes back unchanged before any conversion
            ' is tried.
            If target.IsInstanceOfType(value) Then Return value
            ' A Nullable target is converted as its underlying type, so Integer? is handled as
            ' Integer.
            Dim t = If(Nullable.GetUnderlyingType(target), target)
            If t Is GetType(String) Then Return ExpressionNode.ToText(value)
            If t Is GetType(Boolean) Then Return ExpressionNode.ToBool(value)
            ' Enum names in text are parsed ignoring case. Numbers go through ToObject, so 2 gives
            ' the member whose value is 2.
            If t.IsEnum Then
                If TypeOf value Is String Then Return [Enum].Parse(t, CStr(value), True)
                Return [Enum].ToObject(t, value)
            End If
            ' When TryDate fails, control falls through to the later branches. Date is
            ' IConvertible, so ChangeType can still try when the value is IConvertible too.
            If t Is GetType(Date) Then
                Dim d As Date
                If ExpressionNode.TryDate(value, d) Then Return d
            End If
            ' Files and folders are built from the text of the value. The path does not have to
            ' exist.
            If t Is GetType(IO.FileInfo) Then Return New IO.FileInfo(ExpressionNode.ToText(value))
            If t Is GetType(IO.DirectoryInfo) Then Return New IO.DirectoryInfo(ExpressionNode.ToText(value))
            ' Guid and TimeSpan parse the value's text and throw when the text does not parse.
            ' TimeSpan reads it with the invariant culture.
            If t Is GetType(Guid) Then Return Guid.Parse(ExpressionNode.ToText(value))
            If t Is GetType(TimeSpan) Then Return TimeSpan.Parse(ExpressionNode.ToText(value), Globalization.CultureInfo.InvariantCulture)
            ' Numbers, texts and other IConvertible values convert through Convert.ChangeType with
            ' the invariant culture, so "1.5" becomes 1.5 whatever the machine culture. A text
            ' that is not a number throws.
            If GetType(IConvertible).IsAssignableFrom(t) AndAlso TypeOf value Is IConvertible Then
                Return System.Convert.ChangeType(value, t, Globalization.CultureInfo.InvariantCulture)
            End If
            ' A generic collection target gets a new List of its first type argument, and each
            ' item is converted by this same method. A String value is excluded because a String
            ' is itself a sequence of characters.
            If t.IsGenericType AndAlso GetType(IEnumerable).IsAssignableFrom(t) AndAlso TypeOf value Is IEnumerable AndAlso Not TypeOf value Is String Then
                Dim itemType = t.GetGenericArguments(0)
                Dim list = DirectCast(Activator.CreateInstance(GetType(List(Of )).MakeGenericType(itemType)), IList)
                For Each v In DirectCast(value, IEnumerable)
                    list.Add(ConvertValue(v, itemType))
                Next
                Return list
            End If
            ' A single value for a target of a text sequence becomes a one-item list of its text,
            ' so the string "ab" gives a list that holds "ab", not its two characters.
            If t Is GetType(IEnumerable(Of String)) OrElse t Is GetType(IEnumerable) Then Return New List(Of String) From {ExpressionNode.ToText(value)}
            ' A value read where an expression is expected (a header variable) is its constant.
            If t Is GetType(IExpression) Then Return AsExpression(value)
            ' Any target that none of the branches above handles goes to the type's CreateFrom
            ' extension.
            Return t.CreateFrom(value, Nothing)
        End Function

        ''' <summary>
        ''' The expression with the variables and names found in dic replaced by their expressions
        ''' (constants stay constants); the others are kept.
        ''' </summary>
        <Extension>
        Public Function Simplify(exp As IExpression, dic As ExpressionDictionary) As IExpression
            ' When there is nothing to substitute, the same instance comes back rather than a
            ' parsed copy. Otherwise the result is always an ExpressionNode.
            If exp Is Nothing OrElse dic Is Nothing OrElse dic.Count = 0 Then Return exp
            Return Substitute(NodeOf(exp), dic, 0)
        End Function

        Private Function Substitute(n As ExpressionNode, dic As ExpressionDictionary, depth As Integer, Optional onlyVariables As Boolean = False) As ExpressionNode
            ' The cap of 32 ends substitution when dictionary entries refer to each other in a
            ' cycle, such as @a to @b and back to @a; the node reached at that point is returned
            ' as it is.
            If depth > 32 Then Return n
            Select Case n.Kind
                Case ExpressionNode.NodeKind.Variable, ExpressionNode.NodeKind.Name
                    ' With onlyVariables set, which ApplyVariables uses, only @variables are
                    ' replaced and column names stay as written.
                    If onlyVariables AndAlso n.Kind = ExpressionNode.NodeKind.Name Then Return n
                    ' Variables are looked up by their name. Names are looked up by their parts
                    ' joined with dots, so the parts dbo, T and C give "dbo.T.C".
                    Dim found = dic.Find(If(n.Kind = ExpressionNode.NodeKind.Variable, n.Name, String.Join(".", n.Parts)))
                    ' When nothing is found, or the entry found is this very node, the node is
                    ' kept unchanged.
                    If found Is Nothing OrElse found Is n Then Return n
                    ' The expression found is substituted in its turn, so chains resolve: @a
                    ' mapped to @b+1, with @b mapped to 2, gives 2+1.
                    Return Substitute(NodeOf(found), dic, depth + 1, onlyVariables)
                ' Constants, stars and sub-queries are leaves that are never rewritten, so
                ' variables inside a sub-query's text stay as they are written.
                Case ExpressionNode.NodeKind.Constant, ExpressionNode.NodeKind.Star, ExpressionNode.NodeKind.Query
                    Return n
                Case Else
                    ' Other nodes are rebuilt with their arguments substituted instead of being
                    ' changed in place, so the original tree stays intact.
                    Return New ExpressionNode With {.Kind = n.Kind, .Op = n.Op, .Name = n.Name, .Parts = n.Parts, .Catalog = n.Catalog,
                                                    .Args = n.Args.Select(Function(a) Substitute(a, dic, depth + 1, onlyVariables)).ToList}
            End Select
        End Function
#End Region

#Region "What it is"
        <Extension>
        Public Function IsConstant(exp As IExpression) As Boolean
            ' TryNodeOf stops a text that cannot be parsed from throwing; such a text then counts
            ' as not constant.
            Dim n = TryNodeOf(exp)
            Return n IsNot Nothing AndAlso n.Kind = ExpressionNode.NodeKind.Constant
        End Function

        ''' <summary>
        ''' Only SyntaxErrorException is caught. Any other exception from NodeOf still propagates.
        ''' </summary>
        Private Function TryNodeOf(exp As IExpression) As ExpressionNode
            Try
                Return NodeOf(exp)
            Catch ex As SyntaxErrorException
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' True for a CONCAT (what ToStringInterpolationExpression makes): it reads as a text with
        ''' {expression} holes.
        ''' </summary>
        <Extension>
        Public Function IsStringInterpolation(exp As IExpression) As Boolean
            ' The function name is compared ignoring case, so concat(...) also counts.
            Dim n = TryNodeOf(exp)
            Return n IsNot Nothing AndAlso n.Kind = ExpressionNode.NodeKind.Function AndAlso String.Equals(n.Op, "CONCAT", StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' The text with holes a CONCAT stands for: CONCAT('Hola ', name) gives "Hola {name}";
        ''' Nothing for other expressions.
        ''' </summary>
        <Extension>
        Public Function StringInterpolation(exp As IExpression) As String
            ' An expression that is not a CONCAT gives Nothing rather than "", so callers can tell
            ' the two cases apart.
            If Not exp.IsStringInterpolation Then Return Nothing
            Dim sb As New System.Text.StringBuilder
            For Each a In NodeOf(exp).Args
                ' Literal braces in constant texts are doubled, so they cannot be mistaken for
                ' holes: 'a{b' becomes a{{b.
                If a.Kind = ExpressionNode.NodeKind.Constant AndAlso TypeOf a.Constant Is String Then
                    sb.Append(CStr(a.Constant).Replace("{", "{{").Replace("}", "}}"))
                ElseIf a.Kind = ExpressionNode.NodeKind.Function AndAlso String.Equals(a.Op, "FORMAT", StringComparison.OrdinalIgnoreCase) AndAlso a.Args.Count = 2 AndAlso a.Args(1).Kind = ExpressionNode.NodeKind.Constant Then
                    sb.Append("{" & a.Args(0).SydadexSql & ":" & CStr(a.Args(1).Constant) & "}")
                Else
                    ' Any other argument is written as its SydadexSql inside braces, so name gives
                    ' {name}.
                    sb.Append("{" & a.SydadexSql & "}")
                End If
            Next
            Return sb.ToString
        End Function

        <Extension>
        Public Function ConstantValue(exp As IExpression) As Object
            ' Anything that is not a constant node gives Nothing, including a text that cannot be
            ' parsed. A constant whose value is Nothing also gives Nothing, so the result alone
            ' does not tell these cases apart.
            Dim n = TryNodeOf(exp)
            Return If(n IsNot Nothing AndAlso n.Kind = ExpressionNode.NodeKind.Constant, n.Constant, Nothing)
        End Function

        <Extension>
        Public Function GetExpressionValue(exp As IExpression) As Object
            ' The order of the checks matters. Select-all is tested first, then null, which gives
            ' DBNull.Value so that a null constant differs from an expression that is not
            ' constant.
            If exp.IsSelectAll Then Return SelectAll.Value
            If exp.IsNull Then Return DBNull.Value
            Return exp.ConstantValue
        End Function

        <Extension>
        Public Function IsNull(exp As IExpression) As Boolean
            Dim n = TryNodeOf(exp)
            ' Only a constant node counts. A @variable that may hold null is not null here.
            Return n IsNot Nothing AndAlso n.Kind = ExpressionNode.NodeKind.Constant AndAlso ExpressionNode.IsNull(n.Constant)
        End Function

        <Extension>
        Public Function IsSelectAll(exp As IExpression) As Boolean
            If exp Is Nothing Then Return False
            ' The identity test on Value runs before any parsing. Failing that, a star node (*)
            ' also counts.
            If exp.Value Is SelectAll.Value Then Return True
            Dim n = TryNodeOf(exp)
            Return n IsNot Nothing AndAlso n.Kind = ExpressionNode.NodeKind.Star
        End Function

        ''' <summary>The catalog item the expression names, if it names one.</summary>
        <Extension>
        Public Function BusinessItem(exp As IExpression) As IBusinessItem
            If exp Is Nothing Then Return Nothing
            ' A SydadexExpression answers only from its own BusinessItem property, and a Nothing
            ' there is final; its Value and its name are not looked at.
            If TypeOf exp Is SydadexExpression Then Return TryCast(DirectCast(exp, SydadexExpression).BusinessItem, IBusinessItem)
            If TypeOf exp.Value Is IBusinessItem Then Return DirectCast(exp.Value, IBusinessItem)
            Dim n = TryNodeOf(exp)
            ' The catalog of the expression takes precedence over the catalog of the node.
            Dim cat = If(exp.Catalog, n?.Catalog)
            If n Is Nothing OrElse n.Kind <> ExpressionNode.NodeKind.Name OrElse cat Is Nothing Then Return Nothing
            Dim wanted = n.Parts.Last
            ' Folders (EsCarpeta) are left out, so a name shared by a folder and an item resolves
            ' to the item.
            Dim items = cat.AllBusinessItems.OfType(Of IBusinessItem).Where(Function(i) Not i.EsCarpeta).ToList
            ' An item whose Guid equals the node's Name wins. Otherwise the last part of the name
            ' is matched against the item's Name or Guid, so dbo.Sales is looked up as Sales; the
            ' first match in catalog order is returned.
            Return If(items.FirstOrDefault(Function(i) n.Name IsNot Nothing AndAlso String.Equals(i.Guid, n.Name, StringComparison.OrdinalIgnoreCase)),
                      items.FirstOrDefault(Function(i) String.Equals(i.Name, wanted, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(i.Guid, wanted, StringComparison.OrdinalIgnoreCase)))
        End Function

        <Extension>
        Public Function IsBusinessItem(exp As IExpression) As Boolean
            ' The item is resolved again on every call, which for a name node means a scan of all
            ' the catalog's items.
            Return exp.BusinessItem IsNot Nothing
        End Function

        ''' <summary>
        ''' Maps the operator text of predicate nodes to OperatorType, ignoring case. '&lt;=' maps
        ''' to LessThan and '&lt;' to LessThanExclusive, in the same way for '&gt;=' and '&gt;'. IN
        ''' and NOT IN here are the value-list kinds; PredicateOperator replaces them with the
        ''' sub-query kinds.
        ''' </summary>
        Private ReadOnly Comparisons As New Dictionary(Of String, OperatorType)(StringComparer.OrdinalIgnoreCase) From {
            {"=", OperatorType.Equal}, {"<>", OperatorType.Distinct}, {"!=", OperatorType.Distinct},
            {"<", OperatorType.LessThanExclusive}, {">", OperatorType.GreaterThanExclusive},
            {"<=", OperatorType.LessThan}, {">=", OperatorType.GreaterThan},
            {"LIKE", OperatorType.Like}, {"NOT LIKE", OperatorType.NotLike}, {"IN", OperatorType.In}, {"NOT IN", OperatorType.NotIn},
            {"BETWEEN", OperatorType.Between}, {"IS NULL", OperatorType.IsNull}, {"IS NOT NULL", OperatorType.IsNotNull},
            {"THAT", OperatorType.That}, {"NOT THAT", OperatorType.ThatNot}, {"CONTAINS", OperatorType.Contains}, {"NOT CONTAINS", OperatorType.NotContains},
            {"STARTS WITH", OperatorType.StartsWith}, {"NOT STARTS WITH", OperatorType.NotStartsWith}, {"ENDS WITH", OperatorType.EndsWith},
            {"NOT ENDS WITH", OperatorType.NotEndsWith}, {"IS IN", OperatorType.InSub}, {"IS NOT IN", OperatorType.NotInSub}}

        ''' <summary>A comparison of a left part with values (=, LIKE, IN, BETWEEN, IS NULL ...).</summary>
        <Extension>
        Public Function IsPredicate(exp As IExpression) As Boolean
            ' A PredicateBase object counts without being parsed.
            If TypeOf exp Is PredicateBase Then Return True
            Dim n = TryNodeOf(exp)
            ' Only binary or unary nodes whose operator is in Comparisons count. AND and OR are
            ' not in it, so a compound condition is not a predicate.
            Return n IsNot Nothing AndAlso (n.Kind = ExpressionNode.NodeKind.Binary OrElse n.Kind = ExpressionNode.NodeKind.Unary) AndAlso
                   Comparisons.ContainsKey(n.Op) AndAlso Not (n.Op = "IN" AndAlso n.Args(1).Kind = ExpressionNode.NodeKind.Query AndAlso False)
        End Function

        <Extension>
        Public Function PredicateOperator(exp As IExpression) As OperatorType
            Dim n = TryNodeOf(exp)
            ' A text that cannot be parsed, or a node without a known operator, gives
            ' OperatorType.None.
            If n Is Nothing OrElse n.Op Is Nothing OrElse Not Comparisons.ContainsKey(n.Op) Then Return OperatorType.None
            ' IN or NOT IN with a sub-query on the right gives InSubquery or NotInSubquery instead
            ' of the list kinds, so x IN (SELECT ...) gives InSubquery.
            If (n.Op = "IN" OrElse n.Op = "NOT IN") AndAlso n.Args(1).Kind = ExpressionNode.NodeKind.Query Then Return If(n.Op = "IN", OperatorType.InSubquery, OperatorType.NotInSubquery)
            Return Comparisons(n.Op)
        End Function

        ''' <summary>The compared part; Nothing for IS [NOT] IN (sub-query), which has none.</summary>
        <Extension>
        Public Function LeftOperand(exp As IExpression) As IExpression
            If Not exp.IsPredicate Then Return Nothing
            Dim n = NodeOf(exp)
            ' IS IN and IS NOT IN hold only the sub-query and have no left part. IN and NOT IN do
            ' not start with "IS ", so they keep their first argument.
            If n.Op.StartsWith("IS ") AndAlso n.Op.EndsWith(" IN") Then Return Nothing
            Return n.Args(0)
        End Function

        ''' <summary>
        ''' This guard is shared by the IsPredicate... helpers. The operator must be one of ops,
        ''' ignoring case, and the node must be binary or unary; otherwise the result is Nothing, so
        ''' callers can chain with ?.
        ''' </summary>
        Private Function PredicateNode(exp As IExpression, ParamArray ops As String()) As ExpressionNode
            Dim n = TryNodeOf(exp)
            If n Is Nothing OrElse n.Op Is Nothing OrElse Not ops.Contains(n.Op, StringComparer.OrdinalIgnoreCase) Then Return Nothing
            If n.Kind <> ExpressionNode.NodeKind.Binary AndAlso n.Kind <> ExpressionNode.NodeKind.Unary Then Return Nothing
            Return n
        End Function

        <Extension>
        Public Function IsPredicateBetween(exp As IExpression) As Boolean
            Return PredicateNode(exp, "BETWEEN", "NOT BETWEEN") IsNot Nothing
        End Function

        <Extension>
        Public Function RightOperandBetween1(exp As IExpression) As IExpression
            ' A BETWEEN node holds the left part and both bounds as its arguments: for x BETWEEN 1
            ' AND 5, the bound 1 is at index 1 and 5 is at index 2.
            Return PredicateNode(exp, "BETWEEN", "NOT BETWEEN")?.Args(1)
        End Function

        <Extension>
        Public Function RightOperandBetween2(exp As IExpression) As IExpression
            Return PredicateNode(exp, "BETWEEN", "NOT BETWEEN")?.Args(2)
        End Function

        ''' <summary>x THAT (condition) / x NOT THAT (condition).</summary>
        <Extension>
        Public Function IsPredicateThat(exp As IExpression) As Boolean
            Return PredicateNode(exp, "THAT", "NOT THAT") IsNot Nothing
        End Function

        ''' <summary>The condition of a THAT predicate.</summary>
        <Extension>
        Public Function PredicateThat(exp As IExpression) As IExpression
            Return PredicateNode(exp, "THAT", "NOT THAT")?.Args(1)
        End Function

        ''' <summary>x [NOT] IN (SELECT ...).</summary>
        <Extension>
        Public Function IsPredicateInSubquery(exp As IExpression) As Boolean
            Dim n = PredicateNode(exp, "IN", "NOT IN")
            ' A Query node on the right is what sets this apart from a value list; IsPredicateIn
            ' tests the opposite.
            Return n IsNot Nothing AndAlso n.Args(1).Kind = ExpressionNode.NodeKind.Query
        End Function

        <Extension>
        Public Function InSubquery(exp As IExpression) As IExpression
            ' The sub-query node comes back only when IsPredicateInSubquery holds; anything else
            ' gives Nothing.
            Return If(exp.IsPredicateInSubquery, NodeOf(exp).Args(1), Nothing)
        End Function

        ''' <summary>IS [NOT] IN (SELECT ...), with no compared part.</summary>
        <Extension>
        Public Function IsPredicateIsInSubquery(exp As IExpression) As Boolean
            Return PredicateNode(exp, "IS IN", "IS NOT IN") IsNot Nothing
        End Function

        <Extension>
        Public Function IsInSubquery(exp As IExpression) As IExpression
            ' For IS [NOT] IN, the sub-query is the first argument.
            Return PredicateNode(exp, "IS IN", "IS NOT IN")?.Args(0)
        End Function

        ''' <summary>x [NOT] IN (values).</summary>
        <Extension>
        Public Function IsPredicateIn(exp As IExpression) As Boolean
            Dim n = PredicateNode(exp, "IN", "NOT IN")
            Return n IsNot Nothing AndAlso n.Args(1).Kind <> ExpressionNode.NodeKind.Query
        End Function

        ''' <summary>x [NOT] CONTAINS / STARTS WITH / ENDS WITH (values).</summary>
        <Extension>
        Public Function IsStringComparisionListPredicate(exp As IExpression) As Boolean
            Return PredicateNode(exp, "CONTAINS", "NOT CONTAINS", "STARTS WITH", "NOT STARTS WITH", "ENDS WITH", "NOT ENDS WITH") IsNot Nothing
        End Function

        ''' <summary>The values of an IN / CONTAINS / STARTS WITH / ENDS WITH list.</summary>
        <Extension>
        Public Function ExpressionListItems(exp As IExpression) As List(Of IExpression)
            ' Any other expression gives a new empty list, never Nothing.
            If Not (exp.IsPredicateIn OrElse exp.IsStringComparisionListPredicate) Then Return New List(Of IExpression)
            Dim right = NodeOf(exp).Args(1)
            ' A list node yields its items, and a single right value yields a one-item list. So x
            ' IN (1,2) gives two items and x CONTAINS 'a' gives one.
            If right.Kind = ExpressionNode.NodeKind.List Then Return right.Args.Cast(Of IExpression).ToList
            Return New List(Of IExpression) From {right}
        End Function

        ''' <summary>Predicates joined by AND or OR.</summary>
        <Extension>
        Public Function IsMultiPredicate(exp As IExpression) As Boolean
            ' Either a MultiPredicateBase object or a binary AND or OR node counts.
            If TypeOf exp Is MultiPredicateBase Then Return True
            Dim n = PredicateNode(exp, "AND", "OR")
            Return n IsNot Nothing AndAlso n.Kind = ExpressionNode.NodeKind.Binary
        End Function

        <Extension>
        Public Function IsMultiPredicateOr(exp As IExpression) As Boolean
            ' Only the top node is tested, so a AND (b OR c) is not an OR.
            Return PredicateNode(exp, "OR") IsNot Nothing
        End Function

        ''' <summary>The parts joined by the top AND (or OR), nested ones of the same kind flattened.</summary>
        <Extension>
        Public Function PredicateList(exp As IExpression) As List(Of IExpression)
            Dim result As New List(Of IExpression)
            Dim n = TryNodeOf(exp)
            If n Is Nothing Then Return result
            ' Flattening follows only the top operator: a AND (b AND c) gives a, b and c, while a
            ' AND (b OR c) gives a and then the OR as one part.
            If n.Kind = ExpressionNode.NodeKind.Binary AndAlso (n.Op = "AND" OrElse n.Op = "OR") Then
                Dim op = n.Op
                Dim pending As New Stack(Of ExpressionNode)
                pending.Push(n)
                While pending.Count > 0
                    Dim c = pending.Pop
                    If c.Kind = ExpressionNode.NodeKind.Binary AndAlso c.Op = op Then
                        ' The right child is pushed first so that the left one is popped first,
                        ' which keeps the parts in the order they are written.
                        pending.Push(c.Args(1))
                        pending.Push(c.Args(0))
                    Else
                        ' A part without a catalog takes the top node's catalog. This is set on
                        ' the part node itself, which still belongs to the tree.
                        c.Catalog = If(c.Catalog, n.Catalog)
                        result.Add(c)
                    End If
                End While
            Else
                ' Anything else, a single predicate included, is returned as the only part, and it
                ' is the original expression rather than its node.
                result.Add(exp)
            End If
            Return result
        End Function

        ''' <summary>The value compared (a list for IN, the first bound for BETWEEN).</summary>
        <Extension>
        Public Function RightOperand(exp As IExpression) As IExpression
            If Not exp.IsPredicate Then Return Nothing
            Dim n = NodeOf(exp)
            ' Only the second argument is returned: the list for IN or the first bound for
            ' BETWEEN. A unary predicate such as IS NULL has none and gives Nothing.
            Return If(n.Args.Count > 1, n.Args(1), Nothing)
        End Function

        <Extension>
        Public Function RightOperands(exp As IExpression) As IEnumerable(Of IExpression)
            If Not exp.IsPredicate Then Return {}
            Dim n = NodeOf(exp)
            ' Every argument after the first is returned, with list items flattened: x BETWEEN 1
            ' AND 5 gives 1 and 5, and x IN (1,2,3) gives 1, 2 and 3.
            Return n.Args.Skip(1).SelectMany(Function(a) If(a.Kind = ExpressionNode.NodeKind.List, a.Args.Cast(Of IExpression), New IExpression() {a})).ToList
        End Function

        ''' <summary>@name, or a bare single name that may stand for a variable.</summary>
        <Extension>
        Public Function IsVariableName(exp As IExpression) As Boolean
            Dim n = TryNodeOf(exp)
            ' A one-part name also counts, because a bare name may stand for a variable; T.C does
            ' not count.
            Return n IsNot Nothing AndAlso (n.Kind = ExpressionNode.NodeKind.Variable OrElse (n.Kind = ExpressionNode.NodeKind.Name AndAlso n.Parts.Count = 1))
        End Function

        ''' <summary>The name of @name, or of a bare single name (VariableName of IExpression).</summary>
        Friend Function NameOfVariable(exp As IExpression) As String
            Dim n = TryNodeOf(exp)
            If n Is Nothing Then Return Nothing
            If n.Kind = ExpressionNode.NodeKind.Variable Then Return n.Name
            If n.Kind = ExpressionNode.NodeKind.Name AndAlso n.Parts.Count = 1 Then Return n.Parts(0)
            Return Nothing
        End Function

        ''' <summary>The @variables the expression reads, each once.</summary>
        <Extension>
        Public Function SqlVariables(exp As IExpression) As List(Of String)
            Dim result As New List(Of String)
            Dim n = TryNodeOf(exp)
            If n IsNot Nothing Then CollectVariables(n, result)
            Return result
        End Function

        Private Sub CollectVariables(n As ExpressionNode, result As List(Of String))
            ' Variables are kept in the order they are first seen and compared ignoring case, so
            ' @A and @a count once.
            If n.Kind = ExpressionNode.NodeKind.Variable AndAlso Not result.Contains(n.Name, StringComparer.OrdinalIgnoreCase) Then result.Add(n.Name)
            If n.Kind = ExpressionNode.NodeKind.Query Then
                ' Sub-query text is not parsed into nodes, so its variables come from tokenising
                ' that text. Tokens that start with @@, the SQL Server system variables such as
                ' @@ROWCOUNT, are skipped.
                For Each t In SqlToken.Tokenize(n.QueryText).Where(Function(x) x.Kind = SqlTokenKind.Variable AndAlso Not x.Text.StartsWith("@@"))
                    If Not result.Contains(t.Text, StringComparer.OrdinalIgnoreCase) Then result.Add(t.Text)
                Next
            End If
            For Each a In n.Args
                CollectVariables(a, result)
            Next
        End Sub

        ''' <summary>The sub-query the expression is, as a query.</summary>
        <Extension>
        Public Function Query(exp As IExpression) As ISydadexConsulta
            ' An expression that already is a query object comes back as it is.
            If TypeOf exp Is ISydadexConsulta Then Return DirectCast(exp, ISydadexConsulta)
            Dim n = TryNodeOf(exp)
            If n Is Nothing OrElse n.Kind <> ExpressionNode.NodeKind.Query Then Return Nothing
            ' A sub-query node is turned into a query from its text through CreateFrom. TryCast
            ' gives Nothing when that does not produce an ISydadexConsulta.
            Return TryCast(GetType(ISydadexConsulta).CreateFrom(n.QueryText, Nothing), ISydadexConsulta)
        End Function

        ''' <summary>
        ''' These function names count as aggregates, ignoring case. HasAggregate looks for them
        ''' anywhere in the tree.
        ''' </summary>
        Private ReadOnly Aggregates As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"SUM", "AVG", "COUNT", "MIN", "MAX", "COUNT_BIG", "STDEV", "VAR"}

        ''' <summary>An aggregate (SUM(x), COUNT(*) ...), or a catalog measure.</summary>
        <Extension>
        Public Function IsMeasure(exp As IExpression) As Boolean
            Dim bi = exp.BusinessItem
            If bi IsNot Nothing Then
                ' When the item's runtime type has an IsMeasure Boolean property, its value, read
                ' by reflection, is the answer.
                Dim p = bi.GetType.GetProperty("IsMeasure")
                If p IsNot Nothing AndAlso p.PropertyType Is GetType(Boolean) Then Return CBool(p.GetValue(bi))
                ' An item of the catalog measures when its definition aggregates.
                If bi.Definition IsNot Nothing AndAlso bi.Definition IsNot exp Then Return bi.Definition.IsMeasure
            End If
            ' Otherwise the expression is a measure when any node in it calls an aggregate, as in
            ' SUM(x) * 2.
            Dim n = TryNodeOf(exp)
            Return n IsNot Nothing AndAlso HasAggregate(n)
        End Function

        ''' <summary>
        ''' The total of the result is the aggregate of the results: no aggregate at all, or one
        ''' SUM / COUNT / MIN / MAX around the whole expression.
        ''' </summary>
        <Extension>
        Public Function IsResultAggregable(exp As IExpression) As Boolean
            Dim n = TryNodeOf(exp)
            ' An expression with no aggregate, or a text that cannot be parsed, counts as
            ' aggregable.
            If n Is Nothing OrElse Not HasAggregate(n) Then Return True
            ' A SUM, COUNT or MIN at the top with no aggregate inside qualifies, and so does a
            ' MAX. SUM(x) qualifies; SUM(x)/COUNT(x) does not, because the division is at the top;
            ' AVG(x) does not either.
            Return n.Kind = ExpressionNode.NodeKind.Function AndAlso {"SUM", "COUNT", "COUNT_BIG", "MIN", "MAX"}.Contains(n.Op.ToUpperInvariant) AndAlso Not n.Args.Any(Function(a) HasAggregate(a))
        End Function

        <Extension>
        Public Function AtomizeForAggregation(exp As IExpression) As ExpressionAtomization
            ' The text is parsed with NodeOf, so a text that cannot be parsed throws here instead
            ' of giving Nothing.
            Return New ExpressionAtomization(NodeOf(exp))
        End Function

        ''' <summary>The catalog items the names of the expression designate.</summary>
        <Extension>
        Public Function SubBusinessItems(exp As IExpression) As List(Of IBusinessItem)
            Dim result As New List(Of IBusinessItem)
            Dim n = TryNodeOf(exp)
            If n Is Nothing Then Return result
            Dim cat = If(exp.Catalog, n.Catalog)
            Dim names As New List(Of List(Of String))
            CollectNames(n, names)
            For Each nameParts In names
                ' Each name is resolved through the BusinessItem lookup of a Name node that
                ' carries the shared catalog. An item reached by two names is listed once.
                Dim bi = New ExpressionNode With {.Kind = ExpressionNode.NodeKind.Name, .Parts = nameParts, .Catalog = cat}.BusinessItem
                If bi IsNot Nothing AndAlso Not result.Contains(bi) Then result.Add(bi)
            Next
            Return result
        End Function

        ''' <summary>
        ''' The expression with the names in renames (old name -> new name, with or without
        ''' brackets, whole or last part) written with their new names.
        ''' </summary>
        <Extension>
        Public Function Rename(exp As IExpression, renames As IDictionary(Of String, String)) As IExpression
            Dim n = NodeOf(exp)
            ' With no renames, the parsed node is returned rather than the original expression.
            If renames Is Nothing OrElse renames.Count = 0 Then Return n
            Dim map As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each kv In renames
                ' Each old name is stored under its Unbracket form and, when it parses as an
                ' identifier, under its parts joined with dots. A later key that maps to the same
                ' entry overwrites the earlier one.
                map(Identifier.Unbracket(kv.Key)) = kv.Value
                If Identifier.Parse(kv.Key) IsNot Nothing Then map(String.Join(".", Identifier.Parse(kv.Key).Parts)) = kv.Value
            Next
            Return RenameNode(n, map)
        End Function

        Private Function RenameNode(n As ExpressionNode, map As Dictionary(Of String, String)) As ExpressionNode
            If n.Kind = ExpressionNode.NodeKind.Name Then
                Dim newName As String = Nothing
                ' A name matches either by all its parts or, for a qualified name, by its last
                ' part alone.
                If map.TryGetValue(String.Join(".", n.Parts), newName) OrElse (n.Parts.Count > 1 AndAlso map.TryGetValue(n.Parts.Last, newName)) Then
                    Dim replaced = Identifier.Parse(newName).Parts.ToList
                    ' On a match by the last part the qualifier is kept, so with Sales renamed to
                    ' Orders, dbo.Sales becomes dbo.Orders. On a match of the whole name, the new
                    ' name replaces every part.
                    If Not map.ContainsKey(String.Join(".", n.Parts)) Then replaced = n.Parts.Take(n.Parts.Count - 1).Concat(replaced).ToList
                    Return New ExpressionNode With {.Kind = n.Kind, .Parts = replaced, .Catalog = n.Catalog}
                End If
                Return n
            End If
            ' Nodes without arguments, other than names, come back as the same instance.
            If n.Args.Count = 0 Then Return n
            ' Composite nodes are rebuilt, with Constant and QueryText copied as well, so the
            ' input tree is not changed.
            Return New ExpressionNode With {.Kind = n.Kind, .Op = n.Op, .Name = n.Name, .Parts = n.Parts, .Constant = n.Constant, .QueryText = n.QueryText, .Catalog = n.Catalog,
                                            .Args = n.Args.Select(Function(a) RenameNode(a, map)).ToList}
        End Function

        Private Function HasAggregate(n As ExpressionNode) As Boolean
            If n.Kind = ExpressionNode.NodeKind.Function AndAlso Aggregates.Contains(n.Op) Then Return True
            Return n.Args.Any(Function(a) HasAggregate(a))
        End Function
#End Region

#Region "Filter"
        ''' <summary>The WHERE part of a filtered expression (value WHERE filter), or Nothing.</summary>
        <Extension>
        Public Function ExpressionFilter(exp As IExpression) As IExpression
            ' Only a SydadexExpression with a non-empty WHERE clause has a filter; parsed nodes
            ' never have one here.
            If TypeOf exp Is SydadexExpression AndAlso Not DirectCast(exp, SydadexExpression).WhereClauseIsNullOrEmpty Then Return exp.WhereClause
            Return Nothing
        End Function

        <Extension>
        Public Function ExpressionFilterType(exp As IExpression) As FilterType
            Return exp.FilterType
        End Function

        ''' <summary>The value part of a filtered expression.</summary>
        <Extension>
        Public Function ExpressionFiltered(exp As IExpression) As IExpression
            ' The value of a SydadexExpression becomes an expression through AsExpression, so a
            ' plain value comes back as a constant. Any other expression is its own value part.
            If TypeOf exp Is SydadexExpression Then Return AsExpression(exp.Value)
            Return exp
        End Function
#End Region

#Region "Text"
        <Extension>
        Public Function SydadexSqlWithGuids(exp As IExpression) As String
            ' The catalog is passed to AddGuids only when it is an ICommonCatalog; otherwise
            ' Nothing is passed.
            Return ExtensionesDeCatalogo.AddGuids(TryCast(exp?.Catalog, ICommonCatalog), exp?.SydadexSql)
        End Function

        ''' <summary>The text with catalog items written by name.</summary>
        <Extension>
        Public Function SydadexSqlWithoutGuids(exp As IExpression) As String
            Return ExtensionesDeCatalogo.RemoveGuids(Nothing, exp?.SydadexSql)
        End Function

        <Extension>
        Public Function CronoSql(exp As IExpression) As String
            ' A Nothing expression gives a Nothing text.
            Return exp?.SydadexSql
        End Function

        <Extension>
        Public Function CronoSqlWithGuids(exp As IExpression) As String
            Return exp.SydadexSqlWithGuids
        End Function

        <Extension>
        Public Function CronoSqlWithoutGuids(exp As IExpression) As String
            Return exp.SydadexSqlWithoutGuids
        End Function

        <Extension>
        Public Function SqlString(exp As IExpression) As SqlString
            Return New SqlString(exp?.SydadexSql)
        End Function

        ''' <summary>The text with the given @variables written as their values.</summary>
        <Extension>
        Public Function ApplyVariables(exp As IExpression, variables As IEnumerable(Of ISqlVariable)) As String
            ' A new dictionary is filled with each variable's Expression under its Name. Nothing
            ' entries are skipped, and a Nothing sequence counts as empty.
            Dim dic As New ExpressionDictionary
            For Each v In If(variables, Enumerable.Empty(Of ISqlVariable))
                If v IsNot Nothing Then dic(v.Name) = v.Expression
            Next
            Dim n = NodeOf(exp)
            ' Substitution runs in onlyVariables mode, so a column that has the same name as a
            ' variable is not replaced. Even with no variables, the text is written again from the
            ' parsed node.
            Return Substitute(n, dic, 0, True).SydadexSql
        End Function
#End Region

#Region "Catalog"
        ''' <summary>A column written by name: column, table.column or [schema].[table].[column].</summary>
        <Extension>
        Public Function IsColumnName(exp As IExpression) As Boolean
            Dim n = TryNodeOf(exp)
            ' Any Name node counts, whether it has one part or more; a @variable does not.
            Return n IsNot Nothing AndAlso n.Kind = ExpressionNode.NodeKind.Name
        End Function

        ''' <summary>The column name written (ColumnName of IExpression).</summary>
        Friend Function NameOfColumn(exp As IExpression) As String
            ' The result is the name as the node's SydadexSql writes it, not the original text of
            ' the expression.
            Return If(exp.IsColumnName, NodeOf(exp).SydadexSql, Nothing)
        End Function

        Private Sub CollectNames(n As ExpressionNode, result As List(Of List(Of String)))
            ' Names are collected depth first, and duplicates are kept; the callers skip the
            ' repeated results.
            If n.Kind = ExpressionNode.NodeKind.Name Then result.Add(n.Parts)
            For Each a In n.Args
                CollectNames(a, result)
            Next
        End Sub

        Private Function TableMatches(t As ITable, qualifier As String) As Boolean
            ' A qualifier matches a table by its alias or by the Name of its parsed table name,
            ' ignoring case. A Nothing qualifier or a Nothing table never matches.
            Return t IsNot Nothing AndAlso qualifier IsNot Nothing AndAlso
                   (String.Equals(t.TableAlias, qualifier, StringComparison.OrdinalIgnoreCase) OrElse
                    String.Equals(Identifier.Parse(If(t.TableName, String.Empty))?.Name, qualifier, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>The catalog columns the names of the expression designate.</summary>
        <Extension>
        Public Function TableColumns(exp As IExpression) As List(Of ITableColumn)
            Dim result As New List(Of ITableColumn)
            Dim n = TryNodeOf(exp)
            Dim cat = If(exp?.Catalog, n?.Catalog)
            If n Is Nothing OrElse cat Is Nothing OrElse cat.Tables Is Nothing Then Return result
            Dim names As New List(Of List(Of String))
            CollectNames(n, names)
            For Each nameParts In names
                Dim column = nameParts.Last
                ' The part before the column is the table qualifier, so in dbo.Sales.Amount it is
                ' Sales. A bare column has no qualifier and is searched for in every table.
                Dim qualifier = If(nameParts.Count > 1, nameParts(nameParts.Count - 2), Nothing)
                For Each t In cat.Tables.Where(Function(x) qualifier Is Nothing OrElse TableMatches(x, qualifier))
                    For Each c In If(t.TableColumns, Enumerable.Empty(Of ITableColumn))
                        ' Every table with a column of that name adds it, so an unqualified Amount
                        ' can give several columns.
                        If String.Equals(c.Name, column, StringComparison.OrdinalIgnoreCase) AndAlso Not result.Contains(c) Then result.Add(c)
                    Next
                Next
            Next
            Return result
        End Function

        ''' <summary>The catalog tables the names of the expression read.</summary>
        <Extension>
        Public Function TablesUsed(exp As IExpression) As List(Of ITable)
            Dim result As New List(Of ITable)
            Dim n = TryNodeOf(exp)
            Dim cat = If(exp?.Catalog, n?.Catalog)
            If n Is Nothing OrElse cat Is Nothing OrElse cat.Tables Is Nothing Then Return result
            Dim names As New List(Of List(Of String))
            CollectNames(n, names)
            ' Only qualified names say which table they read; bare column names add no table.
            For Each nameParts In names.Where(Function(p) p.Count > 1)
                For Each t In cat.Tables.Where(Function(x) TableMatches(x, nameParts(nameParts.Count - 2)))
                    If Not result.Contains(t) Then result.Add(t)
                Next
            Next
            Return result
        End Function
#End Region

    End Module
End Namespace

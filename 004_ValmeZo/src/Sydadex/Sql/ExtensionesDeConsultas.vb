Imports System.Runtime.CompilerServices
Imports ValmeZo

Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' How a query over a catalog stands on the tables of the catalog: the tables it reads, the
    ''' tree of joins from its central table and its split into atomic queries.
    ''' </summary>
    Public Module ExtensionesDeConsultas

        ''' <summary>
        ''' Tables of the catalog the query reads, through its columns and its condition.
        ''' </summary>
        <Extension>
        Public Function TablesUsed(query As ISydadexConsulta) As IEnumerable(Of ITable)
            Dim expressions = query.Columns.EmptyIfNull.Select(Function(c) c.Expression).Concat({query.Predicates})
            Return expressions.Where(Function(e) e IsNot Nothing).
                               SelectMany(Function(e) e.TablesUsed.EmptyIfNull).
                               Where(Function(t) t IsNot Nothing).Distinct.ToList
        End Function

        ''' <summary>
        ''' Tree of the tables of the catalog from the table the query starts from; Nothing for a query
        ''' that reads no catalog.
        ''' </summary>
        <Extension>
        Public Function Diagram(query As ISydadexConsulta) As IDiagram
            Dim cat = query?.Catalog
            If cat Is Nothing Then Return Nothing
            Return CatalogDiagram.Create(cat, CentralTableFor(cat, query.TablesUsed))
        End Function

        ''' <summary>
        ''' One tree of tables for each atomic query (each central table the query needs).
        ''' </summary>
        <Extension>
        Public Function AtomicDiagrams(query As ISydadexConsulta) As IEnumerable(Of IDiagram)
            Dim cat = query?.Catalog
            If cat Is Nothing Then Return Enumerable.Empty(Of IDiagram)
            Return query.AtomicQueries.OfType(Of AtomicQuery).
                         Select(Function(aq) CType(CatalogDiagram.Create(cat, aq.CentralTable), IDiagram)).
                         Where(Function(d) d IsNot Nothing).ToList
        End Function

        ''' <summary>
        ''' Splits a query over a catalog into queries that one central table serves each: every one
        ''' takes all the dimensions and the condition of the query, and the measures its central table
        ''' reaches. A query with no measures, or with all of them on one table, stays whole. They are
        ''' named Q1, Q2... in order.
        ''' </summary>
        <Extension>
        Public Function AtomicQueries(query As ISydadexConsulta) As IEnumerable(Of IAtomicQuery)
            Dim cat = query.Catalog
            If cat Is Nothing Then Return {New AtomicQuery("Q1", query.SydadexSql, Nothing)}
            Dim columns = query.Columns.EmptyIfNull.ToList
            Dim measures = columns.Where(Function(c) c.Expression IsNot Nothing AndAlso c.Expression.IsMeasure(Nothing)).ToList
            Dim dimensions = columns.Except(measures).ToList
            Dim commonExpressions = dimensions.Select(Function(c) c.Expression).Concat({query.Predicates}).Where(Function(e) e IsNot Nothing).ToList
            Dim commonTables = commonExpressions.SelectMany(Function(e) e.TablesUsed.EmptyIfNull).Where(Function(t) t IsNot Nothing).Distinct.ToList

            ' Measures are grouped by the first central table that reaches them and every common
            ' table, in the order the measures come.
            Dim centers As New List(Of ITable)
            Dim groups As New List(Of List(Of ISydadexColumn))
            For Each measure In measures
                Dim tables = commonTables.Concat(measure.Expression.TablesUsed.EmptyIfNull).Where(Function(t) t IsNot Nothing).Distinct.ToList
                Dim center = CentralTableFor(cat, tables)
                If center Is Nothing Then Throw New SydadexException($"{Language.Literals.JoinBetweenTablesNotFound} ({measure.Alias})")
                Dim index = centers.IndexOf(center)
                If index < 0 Then
                    centers.Add(center)
                    groups.Add(New List(Of ISydadexColumn))
                    index = centers.Count - 1
                End If
                groups(index).Add(measure)
            Next
            If centers.Count <= 1 Then
                Return {New AtomicQuery("Q1", query.SydadexSql, If(centers.Count = 1, centers.Single, CentralTableFor(cat, commonTables)))}
            End If

            Dim catalogName = If(query.CatalogName, cat.Name)
            Return centers.Select(Function(center, i) CType(New AtomicQuery($"Q{i + 1}", SelectOf(dimensions.Concat(groups(i)), catalogName, query.Predicates), center), IAtomicQuery)).ToList
        End Function

        ''' <summary>
        ''' The first central table of the catalog from which every given table is reached; with no
        ''' tables, the first central table.
        ''' </summary>
        Private Function CentralTableFor(cat As ICatalog, tables As IEnumerable(Of ITable)) As ITable
            Dim needed = tables.EmptyIfNull.ToList
            Return cat.CentralTables.FirstOrDefault(Function(center) needed.All(Function(t) center.ExistsPathTo(t)))
        End Function

        Private Function SelectOf(columns As IEnumerable(Of ISydadexColumn), catalogName As String, condition As IExpression) As String
            Dim sb As New Text.StringBuilder
            sb.AppendLine("SELECT")
            Dim items = columns.Select(Function(c) If(String.IsNullOrEmpty(c.Alias), c.Expression.SydadexSql, $"{c.Expression.SydadexSql} AS [{c.Alias.Replace("]", "]]")}]"))
            sb.AppendLine(vbTab & String.Join("," & vbCrLf & vbTab, items))
            sb.AppendLine($"FROM DATABASE [{catalogName.Trim("["c, "]"c).Replace("]", "]]")}]")
            If condition IsNot Nothing Then sb.AppendLine($"WHERE {condition.SydadexSql}")
            Return sb.ToString
        End Function

#Region "Target SQL of a catalog query"

        Private ReadOnly AggregateFunctions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "SUM", "COUNT", "COUNT_BIG", "AVG", "MIN", "MAX", "STDEV", "STDEVP", "VAR", "VARP", "STRING_AGG", "CHECKSUM_AGG", "GROUPING"}

        ''' <summary>
        ''' The catalog a query reads: its own, or the one of that name among the catalogs of the
        ''' context (an engine context or a list of catalogs); with no name, the first of them.
        ''' </summary>
        <Extension>
        Public Function ResolveCatalog(query As ISydadexConsulta, context As Object) As ICommonCatalog
            If query.Catalog IsNot Nothing Then Return query.Catalog
            Dim catalogs As IEnumerable(Of ICatalog) = Nothing
            If TypeOf context Is ISharedContext Then
                catalogs = CType(context, ISharedContext).Catalogs
            ElseIf TypeOf context Is IEnumerable(Of ICatalog) Then
                catalogs = CType(context, IEnumerable(Of ICatalog))
            End If
            If catalogs Is Nothing Then Return Nothing
            Return TryCast(If(query.CatalogName = "", catalogs.FirstOrDefault, catalogs.GetCatalogByName(query.CatalogName)), ICommonCatalog)
        End Function

        ''' <summary>
        ''' The target SQL of a query over a catalog (SELECT ... FROM DATABASE catalog): each
        ''' business item is replaced by its definition, the tables the definitions read are joined
        ''' from the central table along the joins of the catalog, the conditions of those tables
        ''' join the WHERE, and when some column or the ORDER BY aggregates, the other columns become the GROUP BY.
        ''' Without ALL (SELECT ALL) each combination of the columns comes once (DISTINCT) when the
        ''' ORDER BY names only columns of the SELECT.
        ''' </summary>
        ''' <param name="ansi">The query runs on an Ansi source.</param>
        <Extension>
        Public Function TranspileCatalogQuery(query As ISydadexConsulta, cat As ICommonCatalog, Optional ansi As Boolean = False) As String
            If cat Is Nothing Then Throw New SydadexException(String.Format(Language.Literals.CatalogNotFoundParameterBetweenParentheses, query.CatalogName))
            Dim items = cat.AllBusinessItems.Where(Function(bi) bi.Definition IsNot Nothing).ToList
            ' The functions and LIKE forms as their forms; on Ansi sources each CONCAT as ||, whether typed in a column, the WHERE or the QUALIFY
            ' or written by those forms and the empty values, before the items' definitions, which keep their own CONCAT, come in.
            Dim forms = Function(sql As String) If(ansi, SqlTextAdapter.ConcatAsAnsi(ExpressionFunctions.WithForms(sql)), ExpressionFunctions.WithForms(sql))

            Dim columns As New List(Of String)
            Dim groupBy As New List(Of String)
            Dim anyAggregate = False
            Dim texts As New List(Of String)
            ' Calculated columns and the final filter (QUALIFY) read the columns of the result by
            ' their aliases: the query then reads them from the SELECT of the catalog's tables.
            Dim outer As New List(Of String)
            Dim calculated As New List(Of String)
            Dim anyCalculated = False
            For Each col In query.Columns.EmptyIfNull
                Dim [alias] = $"[{If(col.Alias, "").Replace("]", "]]")}]"
                If col.IsCalculated Then
                    calculated.Add($"{forms(col.Expression.SydadexSqlWithoutGuids)} AS {[alias]}")
                    outer.Add([alias])
                    anyCalculated = True
                    Continue For
                End If
                If Not String.IsNullOrEmpty(col.Alias) Then outer.Add([alias])
                Dim sql = ExpandBusinessItems(items, forms(col.Expression?.SydadexSql), New HashSet(Of ICommonBusinessItem))
                If String.IsNullOrWhiteSpace(sql) Then Continue For
                texts.Add(sql)
                ' The tables of an argument its form leaves out join too: countdistinct(a, b) counts a over b's FROM.
                texts.Add(ExpandBusinessItems(items, col.Expression.SydadexSql, New HashSet(Of ICommonBusinessItem)))
                Dim aggregated = IsAggregated(sql)
                anyAggregate = anyAggregate OrElse aggregated
                If Not aggregated AndAlso AliasesIn(sql).Any Then groupBy.Add(sql)
                columns.Add(If(String.IsNullOrEmpty(col.Alias), sql, $"{sql} AS [{col.Alias.Replace("]", "]]")}]"))
            Next
            If columns.Count = 0 Then columns.Add("*")
            Dim selected = texts.ToList

            Dim conditions As New List(Of String)
            ' IS [NOT] IN (SELECT ...), a panel's rows filtering the others: [NOT] EXISTS a row of that catalog query whose columns that
            ' aggregate nothing equal this row's, a NULL matching a NULL; [Q_In1]... stands for the sub-query, which replaces it when the statement is written.
            Dim predicates = query.Predicates?.SydadexSql
            Dim subQueries As New List(Of String)
            Dim tks = If(SqlToken.TryTokenize(predicates), New List(Of SqlToken))
            Dim withExists As New Text.StringBuilder
            Dim copied = 0
            For i = 0 To tks.Count - 3
                Dim n = If(tks(i + 1).IsWord("NOT"), 1, 0)
                If tks(i).Start < copied OrElse Not tks(i).IsWord("IS") OrElse Not tks(i + n + 1).IsWord("IN") Then Continue For
                Dim k = i + n + 2, depth = 0
                Do
                    depth += If(tks(k).IsSymbol("("), 1, If(tks(k).IsSymbol(")"), -1, 0))
                    k += 1
                Loop While depth > 0
                Dim inner = ParseSingleSelect(predicates.Substring(tks(i + n + 2).End, tks(k - 1).Start - tks(i + n + 2).End), cat)
                Dim innerSql = inner.TranspileCatalogQuery(cat, ansi)
                subQueries.Add(If(ansi, SqlTextAdapter.ToAnsi(innerSql), innerSql))
                Dim name = $"[Q_In{subQueries.Count}]"
                Dim matches = inner.Columns.Where(Function(c) Not c.IsCalculated AndAlso
                    Not IsAggregated(ExpandBusinessItems(items, c.Expression.SydadexSql, New HashSet(Of ICommonBusinessItem)))).
                    Select(Function(c) String.Format("({0} = ({1}) OR {0} IS NULL AND ({1}) IS NULL)",
                        $"{name}.[{c.Alias.Replace("]", "]]")}]", c.Expression.SydadexSql))
                withExists.Append(predicates, copied, tks(i).Start - copied)
                withExists.Append($"{If(n = 1, "NOT ", "")}EXISTS (SELECT 1 FROM {name} WHERE {String.Join(" AND ", matches.DefaultIfEmpty("1 = 1"))})")
                copied = tks(k - 1).End
            Next
            predicates = withExists.Append(predicates, copied, If(predicates?.Length, 0) - copied).ToString
            Dim where = ExpandBusinessItems(items, forms(predicates), New HashSet(Of ICommonBusinessItem))
            If Not String.IsNullOrWhiteSpace(where) Then conditions.Add(where) : texts.Add(where)
            ' A condition that aggregates (a measure's, as the editor's default [Importe] > 0) is of the HAVING: each one joined by AND at the top, an OR whole.
            Dim having As New List(Of String)
            Dim whereNode = If(IsAggregated(where), where.TryToExpression, Nothing)
            If whereNode IsNot Nothing Then
                conditions.Remove(where)
                For Each part In If(whereNode.IsMultiPredicateOr, {where}, whereNode.PredicateList.Select(Function(c) c.SydadexSql))
                    If IsAggregated(part) Then having.Add(part) Else conditions.Add(part)
                Next
                anyAggregate = True
            End If
            Dim qualify = ClauseOf(query.SydadexSql, "QUALIFY", "ORDER")
            Dim topWindow = TopWindowOf(query.SydadexSql)
            ' A plain TOP n PERCENT, which Ansi sources lack, is written as TOP n PERCENT OVER (the query's ORDER BY).
            Dim percentOver = query.IsTop AndAlso query.IsPercent AndAlso topWindow Is Nothing AndAlso cat.Dialect = SqlDialect.Ansi
            Dim wrapped = anyCalculated OrElse qualify IsNot Nothing OrElse topWindow IsNot Nothing OrElse percentOver
            Dim orderBy = OrderByOf(query.SydadexSql)
            ' An ORDER BY of items the outer SELECT lacks orders the catalog's rows by the rank of each such item, [Q_Order1]...,
            ' in its place among the columns of the outer SELECT it names, calculated ones too; a business item's name names the item, as unwrapped.
            Dim ordersInner = wrapped AndAlso Not OrdersBySelected(orderBy, New List(Of String), query, cat)
            Dim shown = outer.Count
            If wrapped AndAlso Not ordersInner Then
                orderBy = ExtensionesDeCatalogo.RemoveGuids(Nothing, orderBy)
            ElseIf ordersInner Then
                Dim split = OrderByItems(orderBy)
                Dim parts = split.Select(Function(p) orderBy.Substring(p.First.Start, p.Last.End - p.First.Start)).ToList
                For i = 0 To parts.Count - 1
                    Dim ranked = ExpandBusinessItems(items, "ORDER BY " & parts(i), New HashSet(Of ICommonBusinessItem))
                    If ranked = "ORDER BY " & parts(i) AndAlso OrdersBySelected(ranked, New List(Of String), query, cat) Then Continue For
                    Dim same = query.Columns.EmptyIfNull.FirstOrDefault(Function(c) Not c.IsCalculated AndAlso OrdersBySelected(ranked,
                        {ExpandBusinessItems(items, c.Expression?.SydadexSql, New HashSet(Of ICommonBusinessItem))}.ToList, query, cat))?.Alias
                    If Not String.IsNullOrEmpty(same) Then
                        parts(i) = $"[{same.Replace("]", "]]")}]" & String.Concat(split(i).TakeLast(OrderWords(split(i))).Select(Function(t) " " & t.Text))
                        Continue For
                    End If
                    texts.Add(ranked)
                    anyAggregate = anyAggregate OrElse IsAggregated(ranked)
                    columns.Add($"DENSE_RANK() OVER ({ranked}) AS [Q_Order{i + 1}]")
                    outer.Add($"[Q_Order{i + 1}]")
                    parts(i) = $"[Q_Order{i + 1}]"
                Next
                orderBy = ExtensionesDeCatalogo.RemoveGuids(Nothing, "ORDER BY " & String.Join(", ", parts))
            Else
                orderBy = ExpandBusinessItems(items, orderBy, New HashSet(Of ICommonBusinessItem))
                If Not String.IsNullOrWhiteSpace(orderBy) Then texts.Add(orderBy)
                anyAggregate = anyAggregate OrElse IsAggregated(orderBy)
            End If
            ' TOP n OVER (window): the first n rows of each partition, in the window's order; with PERCENT, the
            ' first n percent of the partition's [Q_Rows] rows, rounded up as TOP n PERCENT: ([Q_Top] - 1) * 100 < n * [Q_Rows].
            Dim numbered = Function(w As String) $"ROW_NUMBER() OVER ({w}) AS [Q_Top]" &
                If(query.IsPercent, $", COUNT(*) OVER ({w} ROWS BETWEEN UNBOUNDED PRECEDING AND UNBOUNDED FOLLOWING) AS [Q_Rows]", "")
            ' A window that names items the query's columns lack numbers the catalog's rows, where the items are expanded.
            Dim window = ExpandBusinessItems(items, topWindow, New HashSet(Of ICommonBusinessItem)(
                items.Where(Function(bi) query.Columns.EmptyIfNull.Any(Function(c) String.Equals(c.Alias, bi.Name, StringComparison.OrdinalIgnoreCase)))))
            Dim windowInner = window <> topWindow
            If windowInner Then
                window = ExpandBusinessItems(items, topWindow, New HashSet(Of ICommonBusinessItem))
                texts.Add(window)
                anyAggregate = anyAggregate OrElse IsAggregated(window)
                columns.Add(numbered(window))
            End If
            If percentOver Then topWindow = If(orderBy, "")

            ' Tables are found by the aliases the expanded texts qualify their columns with.
            Dim aliases = texts.SelectMany(Function(t) AliasesIn(t)).Distinct(StringComparer.OrdinalIgnoreCase).ToList
            Dim tables = cat.Tables.EmptyIfNull.Where(Function(t) aliases.Contains(t.TableAlias, StringComparer.OrdinalIgnoreCase)).ToList
            For Each t In tables.Where(Function(tb) tb.WhereClause IsNot Nothing)
                conditions.Add(t.WhereClause.SydadexSql)
            Next

            Dim sb As New Text.StringBuilder
            Dim top = If(query.IsTop AndAlso topWindow Is Nothing, $" TOP ({query.TopLimit}){If(query.IsPercent, " PERCENT", "")}", "")
            sb.Append("SELECT")
            If query.IsSelectDistinct OrElse (Not query.IsSelectAll AndAlso OrdersBySelected(orderBy, selected, query, cat)) Then sb.Append(" DISTINCT")
            If Not wrapped Then sb.Append(top)
            sb.AppendLine()
            sb.AppendLine(vbTab & String.Join("," & vbCrLf & vbTab, columns))
            If tables.Count > 0 Then sb.Append(FromClause(cat, tables))
            If conditions.Count > 0 Then sb.AppendLine("WHERE " & String.Join(" AND ", conditions.Select(Function(c) $"({c})")))
            If anyAggregate AndAlso groupBy.Count > 0 Then sb.AppendLine("GROUP BY " & String.Join(", ", groupBy.Distinct))
            If having.Count > 0 Then sb.AppendLine("HAVING " & String.Join(" AND ", having.Select(Function(c) $"({c})")))
            If wrapped Then
                Dim names = query.Columns.EmptyIfNull.Select(Function(c) c.Alias).Where(Function(a) Not String.IsNullOrEmpty(a)).ToList
                ' Each calculated column is read over the columns before it, calculated ones too.
                Dim calculatedFrom = sb.ToString
                For Each c In calculated
                    calculatedFrom = $"SELECT [Q].*, {BracketAliases(c, names)} FROM ({calculatedFrom}) AS [Q]"
                Next
                If topWindow IsNot Nothing AndAlso Not windowInner Then
                    Dim topColumns = numbered(BracketAliases(ExtensionesDeCatalogo.RemoveGuids(Nothing, topWindow), names))
                    calculatedFrom = $"SELECT [Q].*, {topColumns} FROM ({calculatedFrom}) AS [Q]"
                End If
                Dim calculatedSelect = $"SELECT {String.Join(", ", outer)} FROM ({calculatedFrom}) AS [Q]" &
                    If(topWindow Is Nothing, "",
                       If(query.IsPercent, $" WHERE ([Q_Top] - 1) * 100 < {query.TopLimit} * [Q_Rows]", $" WHERE [Q_Top] <= {query.TopLimit}"))
                sb.Clear.AppendLine($"SELECT{top} {If(ordersInner, String.Join(", ", outer.Take(shown)), "*")} FROM ({calculatedSelect}) AS [F]")
                orderBy = BracketAliases(orderBy, names)
                If qualify IsNot Nothing Then sb.AppendLine("WHERE " & BracketAliases(forms(ExtensionesDeCatalogo.RemoveGuids(Nothing, qualify)), names))
            End If
            If Not String.IsNullOrWhiteSpace(orderBy) Then sb.AppendLine(orderBy)
            For i = 1 To subQueries.Count
                sb.Replace($"FROM [Q_In{i}]", $"FROM ({subQueries(i - 1)}) AS [Q_In{i}]")
            Next
            Return sb.ToString
        End Function

        ''' <summary>
        ''' The text with each bare name that is one of the aliases written between brackets as that alias (the one spelled as it first), so
        ''' that it names that column of the result whatever the dialect does with plain names; an ORDER BY item's own words stay words,
        ''' so do ASC, DESC or NULLS after a bare alias and the ORDER or PARTITION BY.
        ''' </summary>
        Private Function BracketAliases(sql As String, aliases As List(Of String)) As String
            Dim tokens = SqlToken.TryTokenize(sql)
            If tokens Is Nothing Then Return sql
            Dim sb As New Text.StringBuilder(sql)
            For i = tokens.Count - 1 To 0 Step -1
                Dim tk = tokens(i)
                If tk.Kind <> SqlTokenKind.Word OrElse Not aliases.Contains(tk.Text, StringComparer.OrdinalIgnoreCase) Then Continue For
                If (i > 0 AndAlso (tokens(i - 1).IsSymbol(".") OrElse tokens(i - 1).IsWord("AS"))) OrElse (i + 1 < tokens.Count AndAlso tokens(i + 1).IsSymbol("(")) Then Continue For
                If IsOrderWord(tokens, i) OrElse i + 1 < tokens.Count AndAlso tokens(i + 1).IsWord("BY") Then Continue For
                If i > 0 AndAlso (tk.IsWord("BY") AndAlso tokens(i - 1).IsWord("ORDER", "PARTITION") OrElse
                    tk.IsWord("ASC", "DESC", "NULLS") AndAlso aliases.Contains(tokens(i - 1).Text, StringComparer.OrdinalIgnoreCase)) Then Continue For
                Dim [alias] = If(aliases.Contains(tk.Text), tk.Text, aliases.First(Function(a) String.Equals(a, tk.Text, StringComparison.OrdinalIgnoreCase)))
                sb.Remove(tk.Start, tk.Length).Insert(tk.Start, $"[{[alias]}]")
            Next
            Return sb.ToString
        End Function

        ''' <summary>
        ''' FROM the central table, then each table it needs joined along the shortest path of
        ''' joins of the catalog.
        ''' </summary>
        Private Function FromClause(cat As ICatalog, tables As List(Of ITable)) As String
            ' From the first table of the query that reaches the others, so that a query over
            ' master tables gives each master once; else from the central table.
            Dim center = If(tables.FirstOrDefault(Function(t) tables.All(Function(x) t.ExistsPathTo(x))), CentralTableFor(cat, tables))
            If center Is Nothing Then Throw New SydadexException($"{Language.Literals.JoinBetweenTablesNotFound} ({String.Join(", ", tables.Select(Function(t) t.TableAlias))})")
            ' The join that first reaches each table, walking out from the centre.
            Dim reachedBy As New Dictionary(Of ITable, IJoin)
            Dim order As New List(Of ITable) From {center}
            Dim pending As New Queue(Of ITable)
            pending.Enqueue(center)
            While pending.Count > 0
                Dim current = pending.Dequeue
                For Each jn In cat.JoinsFrom(current)
                    Dim target = jn.Table2
                    If target Is Nothing OrElse target Is center OrElse reachedBy.ContainsKey(target) Then Continue For
                    reachedBy(target) = jn
                    order.Add(target)
                    pending.Enqueue(target)
                Next
            End While
            Dim needed As New HashSet(Of ITable)
            For Each t In tables
                Dim current = t
                While current IsNot center AndAlso reachedBy.ContainsKey(current) AndAlso needed.Add(current)
                    current = reachedBy(current).Table1
                End While
            Next
            Dim sb As New Text.StringBuilder
            sb.AppendLine($"FROM {center.TableSource(center.TableAlias)} AS [{center.TableAlias.Replace("]", "]]")}]")
            For Each t In order.Where(Function(tb) needed.Contains(tb))
                sb.AppendLine(vbTab & reachedBy(t).JoinClause)
            Next
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Replaces each reference to a business item ([Name], [Name]|[guid]) by its definition
        ''' between parentheses, down to the columns of the tables. Qualified names, function names,
        ''' aliases and an ORDER BY item's own ASC, DESC, NULLS, FIRST or LAST are left alone; an item met again inside itself is not expanded again.
        ''' </summary>
        Private Function ExpandBusinessItems(items As List(Of ICommonBusinessItem), sql As String, expanding As HashSet(Of ICommonBusinessItem)) As String
            If String.IsNullOrEmpty(sql) Then Return sql
            Dim tokens = SqlToken.TryTokenize(sql)
            If tokens Is Nothing Then Return sql
            Dim sb As New Text.StringBuilder
            Dim copied = 0
            For i = 0 To tokens.Count - 1
                Dim tk = tokens(i)
                If Not tk.IsName Then Continue For
                If i > 0 AndAlso (tokens(i - 1).IsSymbol(".") OrElse tokens(i - 1).IsSymbol("|") OrElse tokens(i - 1).IsWord("AS")) Then Continue For
                If IsOrderWord(tokens, i) Then Continue For
                If i + 1 < tokens.Count AndAlso (tokens(i + 1).IsSymbol(".") OrElse tokens(i + 1).IsSymbol("(")) Then Continue For
                Dim [end] = tk.End
                Dim item As ICommonBusinessItem = Nothing
                If i + 2 < tokens.Count AndAlso tokens(i + 1).IsSymbol("|") AndAlso tokens(i + 2).Kind = SqlTokenKind.QuotedIdentifier Then
                    Dim guid = Identifier.Unbracket(tokens(i + 2).Text)
                    item = items.FirstOrDefault(Function(bi) bi.Guid = guid OrElse bi.AlternativeGuids.EmptyIfNull.Contains(guid))
                    [end] = tokens(i + 2).End
                End If
                If item Is Nothing Then
                    Dim name = Identifier.Unbracket(tk.Text)
                    Dim named = items.Where(Function(bi) String.Equals(bi.Name, name, StringComparison.OrdinalIgnoreCase)).Take(2).ToList
                    If named.Count = 1 Then item = named.Single
                End If
                If item Is Nothing OrElse expanding.Contains(item) Then Continue For
                expanding.Add(item)
                Dim definition = ExpandBusinessItems(items, item.Definition.SydadexSql, expanding)
                expanding.Remove(item)
                sb.Append(sql, copied, tk.Start - copied).Append("(").Append(definition).Append(")")
                copied = [end]
            Next
            sb.Append(sql, copied, sql.Length - copied)
            Return sb.ToString
        End Function

        ''' <summary>
        ''' True when the text calls an aggregate function (SUM, COUNT, AVG...); one followed by OVER (a window) reads
        ''' the rows without grouping them, so only an aggregate inside it counts.
        ''' </summary>
        Private Function IsAggregated(sql As String) As Boolean
            Dim tokens = SqlToken.TryTokenize(sql)
            If tokens Is Nothing Then Return False
            For i = 0 To tokens.Count - 2
                If tokens(i).Kind = SqlTokenKind.Word AndAlso AggregateFunctions.Contains(tokens(i).Text) AndAlso tokens(i + 1).IsSymbol("(") Then
                    Dim depth = 0, k = i + 1
                    Do
                        If tokens(k).IsSymbol("(") Then depth += 1
                        If tokens(k).IsSymbol(")") Then depth -= 1
                        k += 1
                    Loop While depth > 0 AndAlso k < tokens.Count
                    If k >= tokens.Count OrElse Not tokens(k).IsWord("OVER") Then Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' The table aliases a text qualifies its columns with (alias.column).
        ''' </summary>
        Private Function AliasesIn(sql As String) As IEnumerable(Of String)
            Dim result As New List(Of String)
            Dim tokens = SqlToken.TryTokenize(sql)
            If tokens Is Nothing Then Return result
            For i = 0 To tokens.Count - 3
                If tokens(i).IsName AndAlso tokens(i + 1).IsSymbol(".") AndAlso tokens(i + 2).IsName AndAlso
                   Not (i > 0 AndAlso tokens(i - 1).IsSymbol(".")) Then
                    result.Add(Identifier.Unbracket(tokens(i).Text))
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' The text of a clause of the main SELECT (after its word, up to the next given word, a
        ''' semicolon or the end), or Nothing.
        ''' </summary>
        Friend Function ClauseOf(sql As String, word As String, nextWord As String) As String
            If String.IsNullOrEmpty(sql) Then Return Nothing
            Dim tokens = SqlToken.TryTokenize(sql)
            If tokens Is Nothing Then Return Nothing
            Dim depth = 0, start = -1
            For i = 0 To tokens.Count - 1
                If tokens(i).IsSymbol("(") Then depth += 1
                If tokens(i).IsSymbol(")") Then depth -= 1
                If depth <> 0 Then Continue For
                If start < 0 AndAlso tokens(i).IsWord(word) AndAlso i + 1 < tokens.Count Then
                    start = tokens(i + 1).Start
                ElseIf start >= 0 AndAlso (tokens(i).IsWord(nextWord) OrElse tokens(i).Kind = SqlTokenKind.Semicolon) Then
                    Return sql.Substring(start, tokens(i).Start - start).Trim
                End If
            Next
            Return If(start < 0, Nothing, sql.Substring(start).Trim)
        End Function

        ''' <summary>How many of an ORDER BY item's last words are its own NULLS FIRST or LAST and, before them, ASC or DESC.</summary>
        Friend Function OrderWords(item As List(Of SqlToken)) As Integer
            Dim n = If(item.Count > 2 AndAlso item(item.Count - 2).IsWord("NULLS"), 2, 0)
            Return If(item.Count > n + 1 AndAlso item(item.Count - n - 1).IsWord("ASC", "DESC"), n + 1, n)
        End Function

        ''' <summary>
        ''' True when the token at i is an ORDER BY item's own word, not a name: ASC, DESC or NULLS after the item's expression
        ''' (a bracketed name, a literal or a closing parenthesis) or NULLS after ASC or DESC, and the FIRST or LAST after NULLS;
        ''' not the first column after TOP n, TOP (n) or TOP n [PERCENT] OVER (window), which is a name.
        ''' </summary>
        Friend Function IsOrderWord(tokens As List(Of SqlToken), i As Integer) As Boolean
            If i = 0 Then Return False
            Dim previous = tokens(i - 1)
            Dim afterItem = previous.IsSymbol(")") OrElse previous.IsWord("ASC", "DESC") OrElse
                            previous.Kind <> SqlTokenKind.Word AndAlso previous.Kind <> SqlTokenKind.Symbol
            If previous.IsWord("NULLS") Then Return True
            If Not tokens(i).IsWord("ASC", "DESC", "NULLS") OrElse Not afterItem Then Return False
            ' Back over what follows a TOP (its number, parentheses, PERCENT, OVER and its window): reaching the TOP, it is a name.
            Dim k = i - 1, depth = 0
            Do
                depth += If(tokens(k).IsSymbol(")"), 1, If(tokens(k).IsSymbol("("), -1, 0))
                k -= 1
            Loop While k >= 0 AndAlso (depth > 0 OrElse tokens(k).IsWord("OVER", "PERCENT") OrElse tokens(k + 1).IsWord("OVER", "PERCENT"))
            Return k < 0 OrElse Not tokens(k).IsWord("TOP")
        End Function

        ''' <summary>
        ''' True when each item of the ORDER BY (its own ASC / DESC and NULLS words aside) is a column of the SELECT, by its
        ''' text, its alias or its position, as a DISTINCT query needs; an item written with its guid names the item of that guid,
        ''' a column of the SELECT only when the column of its name is that item.
        ''' </summary>
        Private Function OrdersBySelected(orderBy As String, selected As List(Of String), query As ISydadexConsulta, cat As ICommonCatalog) As Boolean
            If String.IsNullOrWhiteSpace(orderBy) Then Return True
            Dim items = OrderByItems(orderBy)
            If items Is Nothing Then Return False
            Dim compact = Function(t As IEnumerable(Of SqlToken)) String.Concat(t.Select(Function(x) x.Text))
            Dim named = Function(sql As String) String.Join("|", SqlToken.TryTokenize(cat.RemoveUnnecessaryGuids(sql)).EmptyIfNull.
                                                              Select(Function(x) Identifier.Unbracket(x.Text)))
            Return items.All(Function(item)
                                 item.RemoveRange(item.Count - OrderWords(item), OrderWords(item))
                                 If item.Count = 3 AndAlso item(1).IsSymbol("|") Then
                                     Return query.Columns.EmptyIfNull.Any(
                                         Function(c) String.Equals(c.Alias, Identifier.Unbracket(item(0).Text), StringComparison.OrdinalIgnoreCase) AndAlso
                                                     String.Equals(named(c.Expression?.SydadexSql), named(compact(item)), StringComparison.OrdinalIgnoreCase))
                                 End If
                                 If item.Count = 1 AndAlso item(0).Kind = SqlTokenKind.Number AndAlso
                                    Val(item(0).Text) >= 1 AndAlso Val(item(0).Text) <= query.Columns.EmptyIfNull.Count Then Return True
                                 If item.Count = 1 AndAlso query.Columns.EmptyIfNull.Any(Function(c) String.Equals(c.Alias, Identifier.Unbracket(item(0).Text), StringComparison.OrdinalIgnoreCase)) Then Return True
                                 Return selected.Any(Function(s) String.Equals(compact(SqlToken.TryTokenize(s).EmptyIfNull), compact(item), StringComparison.OrdinalIgnoreCase))
                             End Function)
        End Function

        ''' <summary>
        ''' The items of an ORDER BY clause (its commas between parentheses aside), each as its tokens with its ASC / DESC;
        ''' Nothing when the text does not tokenize.
        ''' </summary>
        Friend Function OrderByItems(orderBy As String) As List(Of List(Of SqlToken))
            Dim tokens = SqlToken.TryTokenize(orderBy)
            If tokens Is Nothing Then Return Nothing
            Dim items As New List(Of List(Of SqlToken)) From {New List(Of SqlToken)}
            Dim depth = 0
            For Each tk In tokens.Skip(2)
                If tk.IsSymbol("(") Then depth += 1
                If tk.IsSymbol(")") Then depth -= 1
                If depth = 0 AndAlso tk.IsSymbol(",") Then items.Add(New List(Of SqlToken)) Else items.Last.Add(tk)
            Next
            Return items
        End Function

        ''' <summary>
        ''' The window of TOP n [PERCENT] OVER (window) of the main SELECT of a text, or Nothing.
        ''' </summary>
        Friend Function TopWindowOf(sql As String) As String
            Dim tokens = SqlToken.TryTokenize(sql)
            If tokens Is Nothing Then Return Nothing
            Dim depth = 0
            Dim i = tokens.FindIndex(Function(t)
                                         depth += If(t.IsSymbol("("), 1, If(t.IsSymbol(")"), -1, 0))
                                         Return depth = 0 AndAlso t.IsWord("TOP")
                                     End Function)
            If i < 1 OrElse Not tokens(i - 1).IsWord("SELECT", "DISTINCT", "ALL") Then Return Nothing
            i += If(i + 1 < tokens.Count AndAlso tokens(i + 1).IsSymbol("("), 4, 2)
            If i < tokens.Count AndAlso tokens(i).IsWord("PERCENT") Then i += 1
            If i + 1 >= tokens.Count OrElse Not tokens(i).IsWord("OVER") OrElse Not tokens(i + 1).IsSymbol("(") Then Return Nothing
            depth = 0
            For k = i + 1 To tokens.Count - 1
                If tokens(k).IsSymbol("(") Then depth += 1
                If tokens(k).IsSymbol(")") Then depth -= 1
                If depth = 0 Then Return sql.Substring(tokens(i + 1).End, tokens(k).Start - tokens(i + 1).End)
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The ORDER BY clause of the main SELECT of a text, or Nothing.
        ''' </summary>
        Private Function OrderByOf(sql As String) As String
            If String.IsNullOrEmpty(sql) Then Return Nothing
            Dim tokens = SqlToken.TryTokenize(sql)
            If tokens Is Nothing Then Return Nothing
            Dim depth = 0
            For i = 0 To tokens.Count - 2
                If tokens(i).IsSymbol("(") Then depth += 1
                If tokens(i).IsSymbol(")") Then depth -= 1
                If depth = 0 AndAlso tokens(i).IsWord("ORDER") AndAlso tokens(i + 1).IsWord("BY") Then
                    Dim last = tokens.Count - 1
                    While last > i AndAlso tokens(last).Kind = SqlTokenKind.Semicolon : last -= 1 : End While
                    Return sql.Substring(tokens(i).Start, tokens(last).End - tokens(i).Start)
                End If
            Next
            Return Nothing
        End Function

#End Region

    End Module
End Namespace

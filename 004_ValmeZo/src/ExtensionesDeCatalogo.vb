Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports Sydadex.Sql

''' <summary>
''' Work of a catalog over its own model (links back to the catalog, join paths between its
''' tables) and over the Sydadex SQL written against it: business item references carry the
''' guid of the item ([Name]|[guid]) so that a renamed item is still found.
''' </summary>
Public Module ExtensionesDeCatalogo

#Region "Model"

    ''' <summary>
    ''' Links every table (and its columns), join, business item and API data (and the expressions
    ''' of the items and data) back to the catalog, once it has been read or built.
    ''' </summary>
    <Extension>
    Public Sub InitializeCatalog(cat As ICatalog)
        For Each tbl In cat.Tables.EmptyIfNull
            tbl.Catalog = cat
            For Each col In tbl.TableColumns.EmptyIfNull
                col.Table = tbl
            Next
        Next
        For Each jn In cat.Joins.EmptyIfNull.OfType(Of ICommonJoin)
            jn.Catalog = cat
        Next
        For Each bi In cat.AllItems
            bi.Catalog = cat
            For Each expr In ItemExpressions(bi)
                expr.Catalog = cat
            Next
        Next
        For Each apiItem In ApiDatas(cat.ApiResourceRoot)
            For Each expr In {apiItem.Expression, TryCast(apiItem, ApiData)?.Predicate}.Where(Function(e) e IsNot Nothing)
                expr.Catalog = cat
            Next
        Next
    End Sub

    Private Iterator Function ApiDatas(resource As IApiResource) As IEnumerable(Of IApiData)
        If resource Is Nothing Then Return
        For Each apiItem In resource.Data.AllItems
            Yield apiItem
        Next
        For Each child In resource.Items.EmptyIfNull
            For Each apiItem In ApiDatas(child)
                Yield apiItem
            Next
        Next
    End Function

    Private Iterator Function ItemExpressions(item As IBusinessItem) As IEnumerable(Of IExpression)
        Dim expressions As New List(Of IExpression) From {item.Definition, item.LovOrderBy, item.LovPredicate, item.Hyperlink,
                                                          item.GeographyLatitudeField, item.GeographyLongitudeField, item.GeographyIdFieldLinkToMapAttribute}
        Dim common = TryCast(item, ICommonBusinessItem)
        If common IsNot Nothing Then
            expressions.Add(common.IdColumn)
            expressions.Add(common.IdParentColumn)
        End If
        For Each expr In expressions
            If expr IsNot Nothing Then Yield expr
        Next
    End Function

    ''' <summary>
    ''' Every business item of the catalog, folders included, each before its children.
    ''' </summary>
    <Extension>
    Public Iterator Function AllItems(cat As ICatalog) As IEnumerable(Of IBusinessItem)
        If cat Is Nothing Then Return
        For Each item In cat.Items.EmptyIfNull
            For Each subItem In item.AllItems
                Yield subItem
            Next
        Next
    End Function

    <Extension>
    Public Function AllBusinessItems(cat As ICatalog) As IEnumerable(Of ICommonBusinessItem)
        Return cat.Items.EmptyIfNull.SelectMany(Function(item) item.AllBusinessItems)
    End Function

    ''' <summary>
    ''' Joins that start from the given table.
    ''' </summary>
    <Extension>
    Public Function JoinsFrom(cat As ICatalog, t As ITable) As IEnumerable(Of IJoin)
        Return cat.Joins.EmptyIfNull.Where(Function(j) j.Table1 Is t)
    End Function

    ''' <summary>
    ''' Tables a query can start from: those no join reaches. When every table is reached (the
    ''' joins make a cycle) any table can be the centre.
    ''' </summary>
    <Extension>
    Public Function CentralTables(cat As ICatalog) As IEnumerable(Of ITable)
        Dim tables = cat.Tables.EmptyIfNull.ToList
        Dim reached = cat.Joins.EmptyIfNull.Select(Function(j) j.Table2).ToList
        Dim roots = tables.Where(Function(t) Not reached.Contains(t)).ToList
        Return If(roots.Count > 0, roots, tables)
    End Function

    ''' <summary>
    ''' The diagrams of the catalog: the tree of tables reached from each central table.
    ''' </summary>
    <Extension>
    Public Function Diagrams(cat As ICatalog) As IEnumerable(Of IDiagram)
        Return cat.CentralTables.Select(Function(t) CType(CatalogDiagram.Create(cat, t), IDiagram)).Where(Function(d) d IsNot Nothing).ToList
    End Function

    ''' <summary>
    ''' True when one query can use both expressions: some central table reaches every table
    ''' they use. An expression that uses no table goes with anything.
    ''' </summary>
    <Extension>
    Public Function ExisteCamino(cat As ICatalog, expression1 As IExpression, expression2 As IExpression) As Boolean
        Dim tables = TablesOf(expression1).Concat(TablesOf(expression2)).Distinct.ToList
        If tables.Count = 0 Then Return True
        Return cat.CentralTables.Any(Function(central) tables.All(Function(t) central.ExistsPathTo(t)))
    End Function

    <Extension>
    Public Function ExisteCamino(cat As ICatalog, item1 As ICommonBusinessItem, item2 As ICommonBusinessItem) As Boolean
        Return cat.ExisteCamino(item1?.Definition, item2?.Definition)
    End Function

    Private Function TablesOf(expression As IExpression) As IEnumerable(Of ITable)
        If expression Is Nothing Then Return Enumerable.Empty(Of ITable)
        Return expression.TablesUsed.EmptyIfNull.Where(Function(t) t IsNot Nothing)
    End Function

#End Region

#Region "Usage"

    ''' <summary>
    ''' True when the catalog reads the given table (by name, whatever its alias), as one of its
    ''' tables or as a table joined implicitly to one of them.
    ''' </summary>
    <Extension>
    Public Function UsesTable(cat As ICommonCatalog, table As ITable) As Boolean
        If cat Is Nothing OrElse table Is Nothing Then Return False
        Return cat.Tables.EmptyIfNull.Any(Function(t) t.EsTablaEquivalente(table) OrElse
                                                   t.AdditionalTables.EmptyIfNull.Any(Function(name) ExtensionesDeString.IsTableNameEquivalent(name, table.TableName)))
    End Function

    ''' <summary>
    ''' Business items whose definition reads the given table (by name, whatever its alias).
    ''' </summary>
    <Extension>
    Public Function GetBusinessItemsByTable(cat As ICommonCatalog, table As ITable) As IEnumerable(Of ICommonBusinessItem)
        Return cat.AllBusinessItems.Where(Function(bi) bi.Definition IsNot Nothing AndAlso
                                                       bi.TablesUsed.EmptyIfNull.Any(Function(t) t.EsTablaEquivalente(table))).ToList
    End Function

    ''' <summary>
    ''' Business items whose definition reads the given column of the table: alias.column with the
    ''' alias of the table in the catalog, or the bare column when the item reads that table only.
    ''' </summary>
    <Extension>
    Public Function GetBusinessItemsByColumn(cat As ICommonCatalog, table As ITable, columnName As String) As IEnumerable(Of ICommonBusinessItem)
        Dim result As New List(Of ICommonBusinessItem)
        For Each bi In cat.GetBusinessItemsByTable(table)
            Dim tables = bi.TablesUsed.EmptyIfNull.ToList
            Dim aliases = tables.Where(Function(t) t.EsTablaEquivalente(table)).Select(Function(t) t.TableAlias).ToList
            Dim tokens = SqlToken.TryTokenize(bi.Definition.SydadexSql)
            If tokens Is Nothing Then Continue For
            For i = 0 To tokens.Count - 1
                If Not tokens(i).IsName OrElse Not String.Equals(Unbracket(tokens(i).Text), columnName, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim qualified = i >= 2 AndAlso tokens(i - 1).IsSymbol(".")
                If (qualified AndAlso aliases.Any(Function(a) String.Equals(a, Unbracket(tokens(i - 2).Text), StringComparison.OrdinalIgnoreCase))) OrElse
                   (Not qualified AndAlso tables.Count = 1) Then
                    result.Add(bi)
                    Exit For
                End If
            Next
        Next
        Return result
    End Function

#End Region

#Region "Guids"

    ''' <summary>
    ''' Writes every reference to a business item of the catalog as [Name]|[guid]. References
    ''' that already carry a guid, qualified names (alias.column), function names, aliases
    ''' (AS name), an ORDER BY item's own ASC, DESC, NULLS, FIRST or LAST and names shared by several items are left as they are.
    ''' </summary>
    <Extension>
    Public Function AddGuids(cat As ICommonCatalog, sydadexSql As String) As String
        If cat Is Nothing OrElse String.IsNullOrEmpty(sydadexSql) Then Return sydadexSql
        Dim tokens = SqlToken.TryTokenize(sydadexSql)
        If tokens Is Nothing Then Return sydadexSql
        Dim byName = cat.AllBusinessItems.Where(Function(bi) bi.Definition IsNot Nothing AndAlso Not String.IsNullOrEmpty(bi.Guid)).
                         GroupBy(Function(bi) bi.Name, StringComparer.OrdinalIgnoreCase).
                         ToDictionary(Function(g) g.Key, Function(g) g.ToList, StringComparer.OrdinalIgnoreCase)
        Dim replacements As New List(Of KeyValuePair(Of SqlToken, String))
        For i = 0 To tokens.Count - 1
            Dim tk = tokens(i)
            If Not tk.IsName Then Continue For
            Dim previous = If(i > 0, tokens(i - 1), Nothing)
            Dim [next] = If(i + 1 < tokens.Count, tokens(i + 1), Nothing)
            If previous IsNot Nothing AndAlso (previous.IsSymbol(".") OrElse previous.IsSymbol("|") OrElse previous.IsWord("AS")) Then Continue For
            If IsOrderWord(tokens, i) Then Continue For
            If [next] IsNot Nothing AndAlso ([next].IsSymbol(".") OrElse [next].IsSymbol("(") OrElse [next].IsSymbol("|")) Then Continue For
            Dim items As List(Of ICommonBusinessItem) = Nothing
            If byName.TryGetValue(Unbracket(tk.Text), items) AndAlso items.Count = 1 Then
                replacements.Add(New KeyValuePair(Of SqlToken, String)(tk, items.Single.NameWithGuid))
            End If
        Next
        Dim sb As New Text.StringBuilder(sydadexSql)
        For Each r In replacements.OrderByDescending(Function(kv) kv.Key.Start)
            sb.Remove(r.Key.Start, r.Key.Length).Insert(r.Key.Start, r.Value)
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Drops the guids of the business item references ([Name]|[guid] becomes [Name]).
    ''' </summary>
    <Extension>
    Public Function RemoveGuids(cat As ICommonCatalog, sydadexSql As String) As String
        If String.IsNullOrEmpty(sydadexSql) Then Return sydadexSql
        Dim tokens = SqlToken.TryTokenize(sydadexSql)
        If tokens Is Nothing Then Return Regex.Replace(sydadexSql, "(?<=[\]\w])\|\[[^\]\r\n]*\]", "")
        Dim sb As New Text.StringBuilder(sydadexSql)
        For i = tokens.Count - 2 To 1 Step -1
            If tokens(i).IsSymbol("|") AndAlso tokens(i - 1).IsName AndAlso tokens(i + 1).Kind = SqlTokenKind.QuotedIdentifier Then
                sb.Remove(tokens(i).Start, tokens(i + 1).End - tokens(i).Start)
            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Keeps the guid only in the references to business items whose name is shared by several
    ''' items of the catalog: [Name]|[guid] becomes [Name] when the name alone finds the item.
    ''' </summary>
    <Extension>
    Public Function RemoveUnnecessaryGuids(cat As ICommonCatalog, sydadexSql As String) As String
        If cat Is Nothing Then Return cat.RemoveGuids(sydadexSql)
        If String.IsNullOrEmpty(sydadexSql) Then Return sydadexSql
        Dim tokens = SqlToken.TryTokenize(sydadexSql)
        If tokens Is Nothing Then Return sydadexSql
        Dim names = cat.AllBusinessItems.Where(Function(bi) bi.Definition IsNot Nothing).
                        GroupBy(Function(bi) bi.Name, StringComparer.OrdinalIgnoreCase).
                        ToDictionary(Function(g) g.Key, Function(g) g.Count, StringComparer.OrdinalIgnoreCase)
        Dim sb As New Text.StringBuilder(sydadexSql)
        For i = tokens.Count - 2 To 1 Step -1
            If tokens(i).IsSymbol("|") AndAlso tokens(i - 1).IsName AndAlso tokens(i + 1).Kind = SqlTokenKind.QuotedIdentifier Then
                Dim count As Integer
                If Not names.TryGetValue(Unbracket(tokens(i - 1).Text), count) OrElse count <= 1 Then
                    sb.Remove(tokens(i).Start, tokens(i + 1).End - tokens(i).Start)
                End If
            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' True when both texts are the same query once guids, spacing and the case of the words are
    ''' set aside.
    ''' </summary>
    <Extension>
    Public Function AreEquivalent(cat As ICommonCatalog, sydadexSql1 As String, sydadexSql2 As String) As Boolean
        If sydadexSql1 Is Nothing OrElse sydadexSql2 Is Nothing Then Return sydadexSql1 Is sydadexSql2
        Return Normalized(cat, sydadexSql1) = Normalized(cat, sydadexSql2)
    End Function

    Private Function Normalized(cat As ICommonCatalog, sydadexSql As String) As String
        Dim text = cat.RemoveGuids(sydadexSql)
        Dim tokens = SqlToken.TryTokenize(text)
        If tokens Is Nothing Then Return Regex.Replace(text, "\s+", " ").Trim.ToUpperInvariant
        Return String.Join(" ", tokens.Select(Function(t) t.Upper))
    End Function

#End Region

#Region "Variables"

    ''' <summary>
    ''' Variables (@name) a Sydadex SQL text uses, directly or through the definitions of the
    ''' business items it refers to; each once, in order of appearance. System variables (@@...)
    ''' are left out.
    ''' </summary>
    <Extension>
    Public Function SqlVariablesEn(cat As ICommonCatalog, sydadexSql As String) As IEnumerable(Of String)
        Dim result As New List(Of String)
        Dim visited As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        CollectVariables(cat, sydadexSql, result, visited)
        Return result
    End Function

    Private Sub CollectVariables(cat As ICommonCatalog, sydadexSql As String, result As List(Of String), visited As HashSet(Of String))
        If String.IsNullOrEmpty(sydadexSql) Then Return
        Dim tokens = SqlToken.TryTokenize(sydadexSql)
        If tokens Is Nothing Then
            For Each m As Match In Regex.Matches(sydadexSql, "(?<!@)@[\w#$]+")
                AddVariable(result, m.Value)
            Next
            Return
        End If
        Dim items = If(cat Is Nothing, New List(Of ICommonBusinessItem), cat.AllBusinessItems.Where(Function(bi) bi.Definition IsNot Nothing).ToList)
        For i = 0 To tokens.Count - 1
            Dim tk = tokens(i)
            If tk.Kind = SqlTokenKind.Variable Then
                If Not tk.Text.StartsWith("@@") Then AddVariable(result, tk.Text)
            ElseIf tk.IsName AndAlso items.Count > 0 AndAlso Not (i > 0 AndAlso tokens(i - 1).IsSymbol("|")) Then
                Dim name = Unbracket(tk.Text)
                Dim guid = If(i + 2 < tokens.Count AndAlso tokens(i + 1).IsSymbol("|"), Unbracket(tokens(i + 2).Text), Nothing)
                Dim bi = If(guid IsNot Nothing, items.FirstOrDefault(Function(b) b.Guid = guid), Nothing)
                If bi Is Nothing Then
                    Dim named = items.Where(Function(b) String.Equals(b.Name, name, StringComparison.OrdinalIgnoreCase)).ToList
                    If named.Count = 1 Then bi = named.Single
                End If
                ' Each item is followed once, so items that refer to each other end.
                If bi IsNot Nothing AndAlso visited.Add(If(bi.Guid, bi.Name)) Then
                    CollectVariables(cat, bi.Definition.SydadexSql, result, visited)
                End If
            End If
        Next
    End Sub

    Private Sub AddVariable(result As List(Of String), variable As String)
        If Not result.Contains(variable, StringComparer.OrdinalIgnoreCase) Then result.Add(variable)
    End Sub

#End Region

    Private Function Unbracket(name As String) As String
        If name Is Nothing OrElse name.Length < 2 Then Return name
        If name.StartsWith("[") AndAlso name.EndsWith("]") Then Return name.Substring(1, name.Length - 2).Replace("]]", "]")
        If name.StartsWith("""") AndAlso name.EndsWith("""") Then Return name.Substring(1, name.Length - 2).Replace("""""", """")
        Return name
    End Function

End Module

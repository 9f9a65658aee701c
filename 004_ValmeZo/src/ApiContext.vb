' Turns an API resource's data tree into nested dictionaries, lists and scalar values by running
' SQL built from each node's columns. Evaluate, EvaluateObject and EvaluateDictionary each push a
' list of predicates onto Stack before visiting child nodes and pop it afterwards, so every query
' a child runs is narrowed by the rows of all its ancestors. GetRows(QueryBuilder) gathers those
' predicates and the request filter into the query. Execute caches result tables by SQL text for
' the life of one context.
Imports Crono.Sql

Public Class ApiContext

    Public Property Service As ApiService
    Public Property Request As ApiRequest
    ''' <summary>
    ''' Result tables keyed by generated SQL text, kept for one context, so identical SQL runs
    ''' against the service only once.
    ''' </summary>
    Private DicTables As StringDictionary(Of DataTable)
    ''' <summary>
    ''' One entry per open level of evaluation. GetRows reads every level at once, so each Push must
    ''' be matched by a Pop before control returns to the parent.
    ''' </summary>
    Public Property Stack As Stack(Of IEnumerable(Of ApiPredicate))


    Private Sub New(ByVal service As ApiService, ByVal req As ApiRequest)
        Me.Stack = New Stack(Of IEnumerable(Of ApiPredicate))
        Me.DicTables = New StringDictionary(Of DataTable)()
        Me.Service = service
        Me.Request = req
    End Sub

    ''' <summary>
    ''' Each call builds a new context, so the table cache and predicate stack start empty for every
    ''' request.
    ''' </summary>
    Public Shared Function [Get](ByVal service As ApiService, ByVal req As ApiRequest)
        Dim resource As ApiResource = service.GetResource(req)
        Dim cntx As New ApiContext(service, req)

        Return cntx.Evaluate(resource.Data)
    End Function

    Private Function Evaluate(ByVal data As ApiData)
        Dim predicates As New List(Of ApiPredicate)

        ' An empty list is still pushed when the node has no predicate, which keeps the following
        ' Pop balanced.
        If data.Predicate IsNot Nothing Then predicates.Add(New ApiPredicate(data.Predicate))
        Stack.Push(predicates)

        Dim result = EvaluateDirectory(data)

        Stack.Pop()

        Return result
    End Function

    Private Function EvaluateDirectory(ByVal data As ApiData)
        ' This runs before the kind is checked. It returns Nothing when the node has no columns.
        Dim dr As IEnumerable(Of DataRow) = GetRows(data)
        Dim directoryKind = data.DirectoryKind

        If Not data.IsDirectory Then
            Return EvaluateScalar(data)

        ElseIf directoryKind = ApiDirectoryKind.Dictionary Then
            Return EvaluateDictionary(data)

        ElseIf directoryKind = ApiDirectoryKind.ObjectArray Then
            ' With no columns, the result is a one-element list holding an object built with no
            ' row.
            If dr Is Nothing Then Return New List(Of ObjectDictionary) From {EvaluateObject(data, Nothing)}
            Return dr.Select(Function(row) EvaluateObject(data, row)).ToList()

        ElseIf directoryKind = ApiDirectoryKind.Array Then
            Return dr.Select(Of Object)(Function(row) row(0)).ToList()

        ElseIf dr IsNot Nothing AndAlso dr.Count = 0 Then
            Return Nothing

        ElseIf dr IsNot Nothing AndAlso dr.Count > 1 Then
            Throw New MultipleRowsNotExpectedApiException()

        ElseIf directoryKind = ApiDirectoryKind.Object Then
            ' dr?. passes Nothing when there are no columns, so every non-directory field of the
            ' object becomes Nothing.
            Return EvaluateObject(data, dr?.SingleOrDefault())

        ElseIf directoryKind = ApiDirectoryKind.Scalar Then
            Dim row As DataRow = dr.SingleOrDefault()
            Return If(row Is Nothing, Nothing, row.ItemOrNothing(0))

        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Queries the key expression under the current stack, then evaluates only the first item once
    ''' per key. Dictionary.Add throws if the query returns the same key twice.
    ''' </summary>
    Private Function EvaluateDictionary(ByVal data As ApiData)
        Dim query As New QueryBuilder()
        Const Alias_dictionaryKey As String = "dictionaryKey"

        query.AddColumn(Alias_dictionaryKey, data.Expression)
        Dim rows As IEnumerable(Of DataRow) = GetRows(query)

        Dim result As New Dictionary(Of Object, Object)

        Dim value As IApiData = data.ActualItems.FirstOrDefault()

        For Each row In rows
            Dim dicKey As Object = row(Alias_dictionaryKey)
            Dim dicValue As Object = Nothing

            ' Narrows the nested evaluation to rows whose expression equals this key.
            Stack.Push({New ApiPredicate(data.Expression, dicKey)})

            If value IsNot Nothing Then dicValue = Evaluate(value)

            result.Add(dicKey, dicValue)

            Stack.Pop()
        Next

        Return result
    End Function

    Private Function EvaluateScalar(ByVal data As ApiData)
        Dim query As New QueryBuilder()
        Const Alias_column As String = "column"

        query.AddColumn(Alias_column, data.Expression)
        Dim rows As IEnumerable(Of DataRow) = GetRows(query)

        ' More than one row throws; no rows gives Nothing through ?.
        If rows.Count > 1 Then Throw New MultipleRowsNotExpectedApiException

        Return rows.SingleOrDefault()?.Item(Alias_column)
    End Function

    Private Function EvaluateObject(ByVal data As ApiData, row As DataRow) As ObjectDictionary
        ' Builds one predicate per dimension column from the current row. The row test yields none
        ' when row is Nothing.
        Dim predicates As List(Of ApiPredicate) = data.Columns.Where(Function(prop) prop.IsDimension) _
                                                              .ToList() _
                                                              .Where(Function(prop) row IsNot Nothing) _
                                                              .Select(Function(prop) New ApiPredicate(row, prop)) _
                                                              .ToList()
        ' A single object's predicates go into the SQL text rather than being applied in memory.
        If data.DirectoryKind = ApiDirectoryKind.Object Then predicates.ForEach(Sub(f) f.IsPosponible = False)

        Stack.Push(predicates)

        Dim objDic As New ObjectDictionary

        For Each prop In data.ActualItems.EmptyIfNull()
            Dim val As Object

            ' Hidden items get no key at all in the result.
            If prop.Visible Then
                If prop.IsDirectory Then
                    val = Evaluate(prop)
                ElseIf row Is Nothing OrElse row.IsNull(prop.Name) Then
                    val = Nothing
                Else
                    val = row.Item(prop.Name)
                End If

                objDic.Add(prop.Name, val)
            End If

        Next

        Stack.Pop()

        Return objDic
    End Function

    ''' <summary>
    ''' Selects one column per child, aliased by its name. Sorting follows OrderPosition ascending,
    ''' and a missing IsDescending means ascending.
    ''' </summary>
    Private Function GetRows(ByVal data As ApiData) As IEnumerable(Of DataRow)
        Dim columns As List(Of ApiData) = data.Columns.ToList

        If columns.Count > 0 Then
            Dim query As New QueryBuilder
            query.TopFilter = data.TopFilter

            For Each prop In columns
                query.AddColumn(prop.Name, prop.Expression)
            Next

            Dim orders = columns.
                    Where(Function(c) c.OrderPosition.HasValue).
                    OrderBy(Function(c) c.OrderPosition.Value)

            For Each order In orders
                query.AddOrderBy(order.Name, order.IsDescending.ByDefaultFalse())
            Next

            Return GetRows(query)
        Else
            Return Nothing
        End If
    End Function

    Private Function GetRows(ByVal query As QueryBuilder) As IEnumerable(Of DataRow)
        ' Flattens every stack level, so ancestor predicates from all depths apply to this query.
        Dim allPredicates = Stack.SelectMany(Function(predicates) predicates.EmptyIfNull())
        ' Postponed predicates stay out of the query text, so the same query issued for different
        ' parent rows hits the cache in Execute. They are added as extra columns and applied in
        ' memory below. A query with a TopFilter takes them in its text, so its top is per parent row.
        Dim postponiblesPredicates As List(Of ApiPredicate) = allPredicates.Where(Function(pre) pre.IsPosponible AndAlso
                                                                                                 Not If(query.TopFilter?.IsEnabled, False)).ToList()
        ' Except also drops duplicate predicates from the immediate set.
        Dim immediatePredicates As IEnumerable(Of ApiPredicate) = allPredicates.Except(postponiblesPredicates)

        Dim expList = immediatePredicates.Select(Function(pred) pred.Expression).ToList()
        Dim expListFilter As IEnumerable(Of IExpression)

        ' The request filter is added to every query this context runs.
        If Me.Request.Filter IsNot Nothing Then
            expListFilter = Me.Service.Catalog.GetFilteringExpressions(Me.Request.Filter)
            query.AddPredicates(expListFilter)
        End If

        query.AddPredicates(expList)

        For Each prop In postponiblesPredicates
            query.AddColumn(prop.PostponibleColumnName, prop.ApiData.Expression)
        Next

        ' Materialised once, so each row is matched against the postponed predicates a single
        ' time.
        Dim rows As IEnumerable(Of DataRow) = Me.Execute(query).
                                                   DataRows().
                                                   Where(Function(dr) postponiblesPredicates.TrueForAll(Function(pred) pred.Match(dr))).
                                                   ToList()
        Return rows
    End Function

    ''' <summary>
    ''' For example, three parent rows that issue the same child query with only postponed
    ''' predicates cause one ExecuteSelect call and three in-memory filters.
    ''' </summary>
    Private Function Execute(ByVal query As QueryBuilder) As DataTable
        Dim cronoSql As String = query.SydadexSql
        Return DicTables.GetOrAdd(cronoSql, Function() Service.ExecuteSelect(cronoSql, Request))
    End Function
End Class

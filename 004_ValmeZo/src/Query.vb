' Models a query as a column collection, a MultiPredicate of filters, an optional top filter and a
' final filter, and writes them out as Sydadex SQL with SELECT, FROM DATABASE, WHERE, QUALIFY and
' ORDER BY clauses. It can also be built from a parsed statement, whose ORDER BY, QUALIFY and TOP
' window text are mapped back onto columns and filters. Changes to predicates, columns, the final
' filter, select-all and bundling are passed on through RequestUpdateEvent. Setting the catalog
' pushes it down to the columns and predicates, then disables columns whose generated SQL reports
' an error. Renames for the final filter are queued and only applied the next time FinalFilter is
' read.
Imports Sydadex
Imports Sydadex.Sql
Imports ValmeZo.Language

Public Class Query
    Inherits SydadexExpression
    Implements IQuery, IActualizador

    Public Property Panel As DataPanel

    ''' <summary>
    ''' With no panel, changes are always allowed; otherwise the panel's AllowChangesOnQuery
    ''' decides.
    ''' </summary>
    Public Overridable ReadOnly Property AllowChanges As Boolean
        Get
            Return Panel Is Nothing OrElse Panel.AllowChangesOnQuery
        End Get
    End Property

    Private ReadOnly Property IQuery_ParameterDependent As IParameterDependent Implements IQuery.ParameterDependent
        Get
            Return ParameterDependent
        End Get
    End Property

    Public Property Name As String

    Private _IsSelectAll As Boolean
    Public Property IsSelectAll As Boolean
        Set(value As Boolean)
            ' An update is requested only on a real change, so assigning the same value again, as
            ' the constructors may do, fires nothing.
            If Not value = _IsSelectAll Then
                _IsSelectAll = value
                RaiseRequestUpdate()
            End If
        End Set
        Get
            Return _IsSelectAll
        End Get
    End Property

    Public Property IsSelectDistinct As Boolean

    Public Property FinalFilterName As String

    Public Property TopFilter As TopFilter Implements IQuery.TopFilter

    Public ReadOnly Property IsUsingTopFilter As Boolean
        Get
            Return TopFilter IsNot Nothing AndAlso TopFilter.IsEnabled
        End Get
    End Property

    Private Property IQuery_Predicates As IEnumerable(Of IQueryPredicateBase) Implements IQuery.Predicates
        Get
            ' An OR group of several predicates is written as one group of its own, so its union is kept; others as their predicates.
            If Predicates?.UnionType = TiposUnionFiltros.Or AndAlso Predicates.Predicados.Count > 1 Then Return {Predicates}
            ' Gives Nothing when there is no predicate group.
            Return Predicates?.SubPredicates
        End Get
        Set(value As IEnumerable(Of IQueryPredicateBase))
            ' With no predicate group the assignment is silently ignored.
            If Predicates IsNot Nothing Then
                Predicates.SubPredicates = value
            End If
        End Set
    End Property

    Private Property IQuery_FinalFilter As IExpression Implements IQuery.FinalFilter
        Get
            Return FinalFilter
        End Get
        Set(value As IExpression)
            ' Nothing is stored as it is; any other expression that is not already an
            ' ExpressionFilterable is wrapped in one, so the public FinalFilter always holds that
            ' type.
            If value Is Nothing Or TypeOf value Is ExpressionFilterable Then
                FinalFilter = value
            Else
                FinalFilter = New ExpressionFilterable(value)
            End If
        End Set
    End Property

#Region "Catalog"
    Public Event CatalogoCambiado As EventHandler

    Public Overrides Property Catalog As ICommonCatalog
        Get
            ' A dashboard catalog on the panel wins, so while one exists, setting Catalog changes
            ' the base value but not what this getter returns.
            Return If(Panel?.Dashboard?.Catalogo, MyBase.Catalog)
        End Get
        Set(value As ICommonCatalog)
            MyBase.Catalog = value
            ' Propagation runs before CatalogoCambiado, so handlers see columns and predicates
            ' already on the new catalog.
            UpdateCatalog()
            RaiseEvent CatalogoCambiado(Me, EventArgs.Empty)
        End Set
    End Property
    Public Sub UpdateCatalog()
        ' Order matters: the query itself, then the columns (timed under the panel name), then the
        ' predicates, and last the error check, because that check generates SQL against the new
        ' catalog.
        If Not _IsChangingCatalog Then
            ChangeCatalog(Catalog)
            LogTime.Log($"UpdateCatalogColumns ({Panel?.Name})", Sub() Columns.UpdateCatalog())
            Predicates.ChangeCatalog(Catalog)
            DisableColumnsWithErrors()
        End If
    End Sub

#End Region
#Region "Predicados"
    ''' <summary>
    ''' Being WithEvents, reassigning this field, as the constructor from a parsed statement does,
    ''' rewires the Handles clauses to the new group.
    ''' </summary>
    WithEvents _Predicates As New MultiPredicate With {.ParentExpression = Me}
    Public ReadOnly Property Predicates As MultiPredicate
        Get
            Return _Predicates
        End Get
    End Property

#End Region
#Region "Columnas"
    Private Property IQuery_Columns As IEnumerable(Of IQueryColumn) Implements IQuery.Columns
        Get
            Return Columns
        End Get
        Set(value As IEnumerable(Of IQueryColumn))
            ' Every element must be a QueryColumn, or the Cast fails when the sequence is
            ' enumerated.
            Columns = NewColumnCollection(value.Cast(Of QueryColumn))
        End Set
    End Property

    ''' <summary>
    ''' Assigning a new collection through Columns rewires the RequestUpdateEvent and
    ''' BundleChangedEvent handlers below.
    ''' </summary>
    WithEvents _Columns As QueryColumnCollection = NewColumnCollection()
    Public Property Columns As QueryColumnCollection
        Get
            Return _Columns
        End Get
        Protected Set(value As QueryColumnCollection)
            _Columns = value
        End Set
    End Property

    ''' <summary>
    ''' Derived queries can override these two factories to supply their own collection type.
    ''' </summary>
    Protected Overridable Function NewColumnCollection() As QueryColumnCollection
        Return New QueryColumnCollection(Me)
    End Function

    Protected Overridable Function NewColumnCollection(cols As IEnumerable(Of IQueryColumn)) As QueryColumnCollection
        Return New QueryColumnCollection(Me, cols)
    End Function

    Public ReadOnly Property NumIndicadores As Integer
        Get
            ' Gives 0 when there is no column collection.
            Return If(Columns IsNot Nothing, Columns.Indicadores.Count, 0)
        End Get
    End Property

#End Region
#Region "FinalFilter"
    Private WithEvents _SydadexFinalFilter As ExpressionFilterable
    Public Property FinalFilter As ExpressionFilterable
        Get
            ' The flag makes OnFinalFilterExpressionChanged ignore the ExpressionChanged raised by
            ' the rename, so deferred renames raise neither FinalFilterChanged nor an update
            ' request. For example, after ReplaceReferences("A", "B") the next read renames A to B
            ' and empties the queue.
            _UpdatingFinalFilter = True
            If _SydadexFinalFilter IsNot Nothing AndAlso _ReferencesToReplace.Count > 0 Then
                _SydadexFinalFilter.Value = _SydadexFinalFilter.Rename(_ReferencesToReplace)
                _ReferencesToReplace.Clear()
            End If
            _UpdatingFinalFilter = False
            Return _SydadexFinalFilter
        End Get
        Set(value As ExpressionFilterable)
            _SydadexFinalFilter = value
            If _SydadexFinalFilter IsNot Nothing Then
                ' The filter is parented to this query but does not recalculate its catalog when
                ' that parent changes.
                _SydadexFinalFilter.RecalculateCatalogOnParentChanged = False
                _SydadexFinalFilter.ParentExpression = Me
            End If
            ' Called directly with the new value, so FinalFilterChanged and an update request fire
            ' even when the filter is set to Nothing.
            OnFinalFilterExpressionChanged(value)
        End Set
    End Property

    ''' <summary>
    ''' Pending old-to-new column name renames for the final filter, emptied each time they are
    ''' applied.
    ''' </summary>
    Private _ReferencesToReplace As New StringDictionary(Of String)
    Private _UpdatingFinalFilter As Boolean

    Friend Sub ReplaceReferences(oldName As String, newName As String)
        ' The top filter is renamed at once; only the final filter's rename is deferred.
        If TopFilter IsNot Nothing Then
            TopFilter.ReplaceColumnName(oldName, newName)
        End If
        ReplaceReferencesOnFinalFilter(oldName, newName)
    End Sub

    Friend Sub ReplaceReferencesOnFinalFilter(oldName As String, newName As String)
        ' With no final filter the rename is dropped rather than queued.
        If _SydadexFinalFilter IsNot Nothing Then _ReferencesToReplace.Add(oldName, newName)
    End Sub

#End Region
#Region "Constructores"
    Public Sub New()
        MyBase.New
    End Sub
    Public Sub New(query As ISydadexConsulta)
        MyBase.New
        GetValuesFromISydadexConsulta(query)
    End Sub
    Public Sub New(catalog As ICommonCatalog, sql As String)
        MyBase.New
        ' The parsed statement's catalog becomes the query's catalog, and the check below throws
        ' only after the values have been copied.
        Dim stm = catalog.ParseSingleSelect(sql)
        Me.Catalog = stm.Catalog
        GetValuesFromISydadexConsulta(stm)
        If Me.Catalog Is Nothing Then
            Throw New SydadexException(Literals.UndefinedCatalogInQueryExceptionMessage)
        End If
    End Sub
    Private Sub GetValuesFromISydadexConsulta(query As ISydadexConsulta)
        ' Inserting at a running index appends, so columns keep the statement's order; the
        ' finished collection is assigned once, which wires its events.
        Dim cols As QueryColumnCollection = NewColumnCollection()
        Dim i As Integer = 0
        For Each col In query.Columns
            cols.Insert(i, cols.NewColumn(col))
            i += 1
        Next
        Columns = cols
        If query.Predicates IsNot Nothing Then
            ' A statement without predicates leaves the existing empty group in place.
            _Predicates = New MultiPredicate(query.Predicates) With {.ParentExpression = Me}
        End If
        IsSelectAll = query.IsSelectAll
        IsSelectDistinct = query.IsSelectDistinct
        ' A filter is created if any of TOP, a positive limit or PERCENT is present, but IsEnabled
        ' follows TOP alone, so a limit without TOP gives a disabled filter.
        If query.IsTop OrElse query.TopLimit > 0 OrElse query.IsPercent Then
            TopFilter = New TopFilter With {.IsEnabled = query.IsTop, .Limit = query.TopLimit, .IsPercent = query.IsPercent}
        End If
        ' The typed ORDER BY (of columns, by name, position or the expression of one not calculated), QUALIFY and TOP n OVER (window)
        ' become the columns' order, the final filter and the top filter's groups and order, of which the text is rebuilt; an ORDER BY item
        ' keeps the guid of a name several items share, so it names the column of that item only; of no such column, the column its name aliases.
        Dim text = ExtensionesDeCatalogo.RemoveGuids(Nothing, query.SydadexSql)
        ' Fully stripped items, matched by index k with the list below, supply the alias-only
        ' fallback.
        Dim bare = ByItems(ClauseOf(text, "ORDER", "QUALIFY"))
        ' Only unnecessary guids are removed here, so a name shared by several items keeps the
        ' guid that singles out its column.
        For Each o In ByItems(ClauseOf(Catalog.RemoveUnnecessaryGuids(query.SydadexSql), "ORDER", "QUALIFY")).Select(Function(item, k) (item, k))
            ' The column is resolved in this order: a 1-based position number (Val("2") picks
            ' cols(1); a non-numeric name gives 0 and is skipped), then the alias, then a
            ' non-calculated column whose unbracketed expression SQL equals the name, and last the
            ' alias equal to the bare name at the same index. All comparisons ignore case.
            Dim col = If(Val(o.item.Name) >= 1 AndAlso Val(o.item.Name) <= cols.Count, cols(CInt(Val(o.item.Name)) - 1),
                         If(cols.FirstOrDefault(Function(c) String.Equals(c.Alias, o.item.Name, StringComparison.OrdinalIgnoreCase)),
                            If(cols.FirstOrDefault(Function(c) Not c.IsCalculated AndAlso String.Equals(o.item.Name, Identifier.Unbracket(
                                Catalog.RemoveUnnecessaryGuids(c.SydadexExpression?.SydadexSql)), StringComparison.OrdinalIgnoreCase)),
                               cols.FirstOrDefault(Function(c) String.Equals(c.Alias, bare.ElementAtOrDefault(o.k).Name, StringComparison.OrdinalIgnoreCase)))))
            ' A column that an earlier item already orders keeps that order, as SQL does.
            If col IsNot Nothing AndAlso col.OrderByPosition = 0 Then
                ' Positions are 1-based because 0 means the column is not ordered, which is how
                ' the ORDER BY builder and EstaOrdenada read it.
                col.OrderByPosition = o.k + 1
                col.IsDescending = o.item.Desc
            End If
        Next
        Dim qualify = ClauseOf(text, "QUALIFY", "ORDER")
        ' The final filter is assigned through its setter, so it is parented here and
        ' FinalFilterChanged fires.
        If qualify IsNot Nothing Then FinalFilter = New ExpressionFilterable(qualify.ToExpression)
        Dim window = TopWindowOf(text)
        ' Window groups and order apply only when the statement already produced a top filter.
        If window IsNot Nothing AndAlso TopFilter IsNot Nothing Then
            TopFilter.GroupBy = ByItems(ClauseOf(window, "PARTITION", "ORDER")).Select(Function(item) item.Name).ToList
            TopFilter.OrderBy = ByItems(ClauseOf(window, "ORDER", "PARTITION")).
                Select(Function(item) New ColumnOrder With {.ColumnName = item.Name, .OrderMode = If(item.Desc, OrderMode.Desc, OrderMode.Asc)}).ToList
        End If
    End Sub

    ''' <summary>
    ''' The items of a typed "BY a [ASC | DESC] [NULLS FIRST | LAST], b ..." list, empty ones aside: each one's name and whether it is DESC.
    ''' </summary>
    Private Shared Function ByItems(clause As String) As IEnumerable(Of (Name As String, Desc As Boolean))
        ' A missing clause gives an empty list.
        If clause Is Nothing Then Return {}
        ' The "ORDER " prefix lets OrderByItems parse the BY list, and token offsets below index
        ' into this same string. Each name runs from the item's first token to the token before
        ' the last OrderWords(t) tokens and is unbracketed; Desc is true when any of those
        ' trailing tokens is the word DESC.
        Dim by = "ORDER " & clause
        Return OrderByItems(by).Where(Function(t) t.Count > 0).
            Select(Function(t) (Identifier.Unbracket(by.Substring(t(0).Start, t(t.Count - OrderWords(t) - 1).End - t(0).Start)),
                                t.Skip(t.Count - OrderWords(t)).Any(Function(w) w.IsWord("DESC")))).ToList
    End Function

    Public Sub New(c As ICommonCatalog)
        MyBase.New
        ' Assigning through the property runs UpdateCatalog and raises CatalogoCambiado before the
        ' union type is set.
        Catalog = c
        Predicates.UnionType = TiposUnionFiltros.Ninguna
    End Sub

    Public Function Clone() As Query
        ' Catalog is reassigned on the clone so its columns and predicates are updated against it,
        ' ParameterDependent is shared, and column types are refreshed last.
        Dim retVal = Me.SydadexClone(Of Query)()
        retVal.Catalog = Catalog
        retVal.ParameterDependent = ParameterDependent
        retVal.Columns.RefreshColumnsTypes()
        Return retVal
    End Function

#End Region

    ''' <summary>
    ''' Gives "SELECT", then "ALL" when select-all is set, then the top filter's SQL when it is
    ''' enabled, joined by spaces.
    ''' </summary>
    Private Function SelectClause() As String
        Dim lst As New List(Of String) From {
            "SELECT"
        }
        If IsSelectAll Then lst.Add("ALL")

        If (TopFilter?.IsEnabled).GetValueOrDefault Then
            lst.Add(TopFilter.SydadexSql())
        End If
        Return lst.JoinSpace
    End Function

    Private Function ColumnsClause(columns As IEnumerable(Of QueryColumn), includeAtomizedColumns As Boolean) As String
        Dim showBundledColumns As Boolean = (IsBundled AndAlso HasBundledColumnsHidden())
        columns.ForEach(Sub(col)
                            Dim a = col.AliasInterno
                        End Sub)

        Dim col_dec As New List(Of String)
        Dim dict As New StringDictionary(Of String)

        ' Only enabled columns are written.
        For Each col In columns.Where(Function(c) c.IsEnabled)
            Dim colSql = col.SydadexSql()

            ' The alias written is AliasInterno, with each "]" doubled to stay inside the
            ' brackets; for example a]b becomes [a]]b]. It is written whenever an alias is set, or
            ' for every column when bundled columns are shown.
            If Not col.Alias.IsNullOrEmpty() Or showBundledColumns Then
                colSql &= $" AS [{col.AliasInterno.Replace("]", "]]")}]"
            End If
            If showBundledColumns Then
                colSql &= $" {col.ActualBundle().SydadexSql()}"
            End If

            col_dec.Add(colSql)

            ' Hyperlink and id columns follow right after their owning column.
            If col.HasHyperlinkFieldDefined Then
                col_dec.Add($"{col.HyperlinkSydadexSql} AS [{col.HyperlinkColumnAlias}]")
            End If
            If col.HasIdDefined Then
                col_dec.Add($"{col.BusinessItem.IdColumn.SydadexSql} AS [{col.BusinessItem.IdColumnAlias}]")
            End If
            ' Atomized parts are gathered across all columns; on a duplicate key the first value
            ' is kept, and all of them are written after the regular columns.
            If includeAtomizedColumns AndAlso col.AtomizedForAggregation Then
                For Each kv In col.SydadexExpression.AtomizeForAggregation().Bag
                    dict.AddIfNotExists(kv.Key, kv.Value)
                Next
            End If
        Next

        For Each kv In dict
            col_dec.Add($"{kv.Value} {kv.Key.Encorcheta}")
        Next

        Return String.Join("," & vbCrLf, col_dec).Tabulado()

    End Function

    ''' <summary>
    ''' Genera el sql que ha de utilizarse para seleccionar los 
    ''' datos
    ''' </summary>
    ''' <param name="filtroAdicional">Filtro adicional</param>
    Public Function SydadexSqlSinGuids(Optional filtroAdicional As String = Nothing) As String
        ' A query without any columns, enabled or not, produces no SQL.
        If Columns.Count = 0 Then Return Nothing
        Dim s_sql As New Text.StringBuilder

        s_sql.AppendLine(SelectClause())

        ' Atomized aggregation columns are left out when the entry product is SydadexExcel.
        s_sql.AppendLine(ColumnsClause(OverrideColumnsOnSelectClause(), EntryAssembly.Product <> SydadexProducts.SydadexExcel))

        If Catalog Is Nothing Then
            s_sql.AppendLine("FROM DATABASE")
        Else
            s_sql.AppendLine($"FROM DATABASE [{Catalog.Name}]")
        End If

        Dim lst As New List(Of String)

        ' TienePredicados gives -1 for True and 0 for False, so the test is for non-zero.
        If Predicates IsNot Nothing AndAlso TienePredicados() <> 0 Then
            Dim sPred = Predicates.SydadexSqlThatAppliesTo(Me)

            ' An OR filter joined with an additional filter keeps its parentheses.
            Dim orWithMore = Predicates.UnionType = TiposUnionFiltros.Or AndAlso Not String.IsNullOrEmpty(filtroAdicional)
            ' An empty predicate text adds nothing, so WHERE can still come from the additional
            ' filter alone.
            If Not sPred.IsNullOrEmpty Then lst.Add(If(orWithMore, $"({sPred})", sPred))
        End If
        If Not String.IsNullOrEmpty(filtroAdicional) Then
            lst.Add(filtroAdicional)
        End If
        If ((lst.Count) <> 0) Then
            s_sql.AppendLine("WHERE")
            ' Parts are joined by AND; for example "a=1 OR b=2" with an additional filter "c=3"
            ' gives "(a=1 OR b=2)" then "AND c=3".
            s_sql.AppendLine((String.Join(vbCrLf & " AND ", lst).Tabulado))
        End If

        ' qualify
        If FinalFilter IsNot Nothing Then
            s_sql.Append("QUALIFY ")
            ' Reading FinalFilter above has already applied any queued renames.
            s_sql.AppendLine(FinalFilter.SydadexSqlWithoutGuids())
        End If

        ' order
        Dim listColsOrderBy As List(Of QueryColumn) = (From col In Columns Where col.OrderByPosition > 0 Order By col.OrderByPosition).ToList()

        ' Columns are written in OrderByPosition order; those at 0 are left out.
        If listColsOrderBy.Count > 0 Then
            s_sql.AppendLine("ORDER BY")
            s_sql.AppendLine((String.Join(", ", (From col In listColsOrderBy Select col.OrderBy()))))
        End If

        Return s_sql.ToString()
    End Function

    ''' <summary>
    ''' Only the select list uses this override; ORDER BY still reads Columns.
    ''' </summary>
    Protected Overridable Function OverrideColumnsOnSelectClause() As IEnumerable(Of QueryColumn)
        Return Columns
    End Function

    Public Overridable Function NewColumn() As QueryColumn
        Return New QueryColumn(Me, String.Empty)
    End Function
    Public Function TienePredicados() As Integer
        ' CInt of a Boolean gives -1 for True and 0 for False, not 1.
        Return CInt(Predicates.Predicados.Count > 0)
    End Function
    Public Overrides Function SydadexSql() As String
        ' The SQL is built without guids and the catalog then adds them back.
        Return Catalog.AddGuids(Me.SydadexSqlSinGuids())
    End Function
    Public Function EstaOrdenada() As Boolean
        Return (From col In Columns Where col.OrderByPosition > 0).Any
    End Function

    Public Event RequestUpdateEvent(sender As Object, e As EventArgs) Implements IActualizador.RequestUpdateEvent
    ''' <summary>
    ''' Handles both predicate and column update requests and passes on the original sender.
    ''' </summary>
    Private Sub RaiseRequestUpdate(sender As Object, e As EventArgs) Handles _Predicates.RequestUpdateEvent, _Columns.RequestUpdateEvent
        RaiseEvent RequestUpdateEvent(sender, e)
    End Sub
    Private Sub RaiseRequestUpdate()
        RaiseRequestUpdate(Me, EventArgs.Empty)
    End Sub

    Private Sub OnColumnBundleChanged(sender As Object, e As EventArgs) Handles _Columns.BundleChangedEvent
        ' A bundle change matters to the query only while it is bundled.
        If IsBundled Then
            RaiseRequestUpdate()
        End If
    End Sub
    Public Event FinalFilterChanged As EventHandler
    Private Sub OnFinalFilterExpressionChanged(sender As SydadexExpression) Handles _SydadexFinalFilter.ExpressionChanged
        ' Suppressed while the FinalFilter getter applies queued renames.
        If Not _UpdatingFinalFilter Then
            RaiseEvent FinalFilterChanged(Me, EventArgs.Empty)
            RaiseRequestUpdate(sender, EventArgs.Empty)
        End If
    End Sub

    Public Function EsCompatibleCon(p As PredicateBase) As Boolean
        If p Is Nothing Then
            Return True
        ElseIf TypeOf (p) Is MultiPredicateBase Then

            Dim multi As MultiPredicateBase = DirectCast(p, MultiPredicateBase)
            ' Recurses into groups: a group counts only if it has at least one subpredicate and
            ' every one is compatible, so an empty group gives False.
            Return multi.SubPredicates.ToList.TrueForAll(Function(pred) EsCompatibleCon(pred)) AndAlso multi.SubPredicates.Count > 0

        Else

            For Each col As QueryColumn In Columns
                ' A single predicate needs just one enabled compatible column.
                If col.IsEnabled AndAlso col.EsCompatibleCon(p) Then Return True
            Next
            Return False

        End If

    End Function

    Public Sub ClearColumns()
        Columns.Clear()
    End Sub
    Public Sub ClearPredicates()
        Predicates.Predicados.Clear()
    End Sub

    Public Function GetColumnByAlias(columnName As String) As QueryColumn
        ' Matches on AliasInterno and gives the first match, or Nothing.
        Return (From c In Columns Where c.AliasInterno.EsEquivalente(columnName)).FirstOrDefault
    End Function

    Public ReadOnly Property IsTranspilable As Boolean
        Get
            ' Generates the full SQL again on every read.
            Return SydadexSqlSinGuids().IsTranspilable(Catalog, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Deshabilita las columnas que generan error para que se 
    ''' pueda seleccionar
    ''' </summary>
    Public Sub DisableColumnsWithErrors()
        Dim c_w_e As IQueryColumn = ColumnWithError
        If c_w_e IsNot Nothing Then
            ' The snapshot of enabled columns is taken before anything is disabled, so a failed
            ' attempt can restore them.
            Dim listColumns = (From col In Columns Where col.IsEnabled).ToList()

            ' Desactivamos las columnas jefas
            While c_w_e IsNot Nothing
                ' Each pass disables one enabled column, and ColumnWithError only returns enabled
                ' ones, so the loop ends after at most as many passes as there are enabled
                ' columns.
                c_w_e.IsEnabled = False
                c_w_e = Me.ColumnWithError
            End While

            If Not IsTranspilable Then
                ' Si tras desactivar las columnas jefas aun no se puede transpilar
                ' reactivamos la selección de columnas
                listColumns.ForEach(Sub(c) c.IsEnabled = True)
            End If

        End If

    End Sub

    Private ReadOnly Property ColumnWithError As IQueryColumn
        Get
            If Catalog Is Nothing Then
                Return Nothing
            Else
                ' The query is rebuilt and checked against the catalog to get the name of the
                ' failing column, if any.
                Dim columnName As String = SydadexSqlSinGuids().ColumnNameWithError(Catalog, Nothing)
                If columnName.IsNullOrEmpty Then
                    Return Nothing
                Else
                    ' Matches on the user alias, not AliasInterno, and only among enabled columns.
                    Return Columns.Where(Function(c As IQueryColumn) c.IsEnabled And c.Alias = columnName).FirstOrDefault
                End If
            End If
        End Get
    End Property

#Region "Bundle"

    Private _IsBundled As Boolean
    Public Property IsBundled As Boolean
        Get
            ' The flag clears itself when no column has a Hide bundle, without the setter's
            ' visibility refresh or update request.
            If _IsBundled AndAlso Not HasBundledColumnsHidden() Then
                _IsBundled = False
            End If
            Return _IsBundled
        End Get
        Set(value As Boolean)
            If value <> _IsBundled Then
                _IsBundled = value
                ' Visibility is refreshed before the update request, so listeners see the new
                ' visibility.
                RefreshBundleColumnsVisibility()
                RaiseRequestUpdate()
            End If
        End Set
    End Property

    Public Function HasBundledColumnsHidden() As Boolean
        ' True when any column's bundle is of type Hide.
        Return Columns.Any(Function(c) c.Bundle IsNot Nothing AndAlso c.Bundle.BundleType = BundleType.Hide)
    End Function

    Public Function BundledColumns() As IEnumerable(Of QueryColumn)
        Dim cols = Columns
        If cols Is Nothing Then Return Nothing
        ' Gives Nothing when there is no column collection.
        Return cols.EmptyIfNull.Where(Function(c) c.Bundle IsNot Nothing)
    End Function
    Private Sub RefreshBundleColumnsVisibility()
        For Each c In BundledColumns()
            ' While bundled, Hide-type columns are hidden and the rest are shown; when not
            ' bundled, every bundled column is shown.
            c.IsVisible = If(IsBundled, c.Bundle?.BundleType <> BundleType.Hide, True)
        Next
    End Sub

#End Region

End Class

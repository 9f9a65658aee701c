' Models one node of a SydadexSql expression tree: a Value, which may be a constant, a business
' item, a nested expression, the select-all marker or DBNull, optionally narrowed by a WhereClause
' joined with FilterType. Catalog and ParameterDependent are inherited from ParentExpression when
' not set locally. Changing the catalog cascades into the where clause and clears the cached
' BusinessItem. Setting Value syncs the where clause from the incoming expression's filter,
' collapses nested expressions, and then raises PropertyChanged and ExpressionChanged. The
' UpdatingValue and _IsChangingCatalog flags suppress ExpressionChanged while either update runs,
' so a Value assignment raises it at most once, at its end.
Imports System.Runtime.CompilerServices
Imports ValmeZo.ExtensionesGenerales
Imports ValmeZo.Model
Imports Sydadex.Sql
Imports Sydadex.Sql.ExtensionesDeString

Partial Public Class SydadexExpression
    Inherits NotifyPropertyChanged 'implements IExpression
    Implements IExpression

    ''' <summary>
    ''' Defaults to True, so assigning a parent re-applies the possibly inherited catalog unless a
    ''' caller turns this off first.
    ''' </summary>
    Private _RecalculateCatalogOnParentChanged As Boolean = True

    Public Property RecalculateCatalogOnParentChanged As Boolean
        Get
            Return _RecalculateCatalogOnParentChanged
        End Get
        Set(value As Boolean)
            _RecalculateCatalogOnParentChanged = value
        End Set
    End Property

    Private _ParentExpression As SydadexExpression
    Public Property ParentExpression As SydadexExpression
        Get
            Return _ParentExpression
        End Get
        Set(value As SydadexExpression)
            _ParentExpression = value
            If Me.RecalculateCatalogOnParentChanged Then
                ' With no own catalog, Me.Catalog now resolves through the new parent, and
                ' ChangeCatalog pushes it into the where clause and clears the cached
                ' BusinessItem.
                Me.ChangeCatalog(Me.Catalog)
            End If

            ' Picks the catalog default, or _and when there is no catalog or its default is
            ' none, so SydadexSql never joins the where clause with none.
            If FilterType = Sql.FilterType.none AndAlso Me.WhereClause IsNot Nothing Then
                FilterType = If(Me.Catalog Is Nothing OrElse Me.Catalog.DefaultFilterTypeForColumns = Sql.FilterType.none, Sql.FilterType._and, Me.Catalog.DefaultFilterTypeForColumns)
            End If


        End Set
    End Property
    Private _CalcultatedBusinessItem As ICommonBusinessItem

    ''' <summary>
    ''' Cache flag for BusinessItem; ChangeCatalog and the Value setter clear it so the item is
    ''' recomputed against the current catalog and value.
    ''' </summary>
    Private _IsBusinessItemAlreadyCalculated As Boolean
    Public Overridable ReadOnly Property BusinessItem As ICommonBusinessItem
        Get
            If Not Me._IsBusinessItemAlreadyCalculated Then
                ' A Value that is itself a business item is used directly, without parsing.
                _CalcultatedBusinessItem = TryCast(Me.Value, ICommonBusinessItem)
                If _CalcultatedBusinessItem Is Nothing AndAlso TypeOf (Me.Value) Is IExpression Then
                    ' A nested expression is resolved by reparsing its SydadexSql against this
                    ' catalog. It stays Nothing without a catalog or with empty SQL.
                    If Me.Catalog IsNot Nothing AndAlso Not CType(Me.Value, IExpression).SydadexSql.IsNullOrEmpty Then
                        With Me
                            ._CalcultatedBusinessItem = CType(CType(Me.Value, IExpression).SydadexSql.ToExpression(Me.Catalog)?.BusinessItem, ICommonBusinessItem)
                        End With
                    End If
                End If
                ' Set even when the result is Nothing, so a failed resolution is not retried until
                ' the cache is cleared.
                _IsBusinessItemAlreadyCalculated = True
            End If
            Return Me._CalcultatedBusinessItem
        End Get
    End Property

    Protected _IsChangingCatalog As Boolean
    Public Overridable Sub ChangeCatalog(newCatalog As ICommonCatalog)
        'Evitamos el evento al cambiar el catalogo de Value'
        Me._IsChangingCatalog = True
        ' Assigning Catalog re-enters ChangeCatalog through the setter, and these reference checks
        ' stop that recursion once the catalogs match.
        If Me._Catalog IsNot Nothing Then
            If Not newCatalog Is Me._Catalog Then
                Me.Catalog = newCatalog
            End If
        End If
        ' Without an own catalog, one is assigned only when a catalog is inherited or Value is a
        ' non-constant expression; a constant with no parent therefore keeps no catalog.
        If Me.Catalog IsNot Nothing OrElse (TypeOf Me.Value Is IExpression AndAlso Not CType(Me.Value, IExpression).IsConstant) Then
            If Not Me.Catalog Is newCatalog Then
                Me.Catalog = newCatalog
            End If
        End If
        ' The where clause always receives newCatalog itself, even when this node did not adopt
        ' it.
        If Not Me.WhereClause Is Nothing Then Me.WhereClause.ChangeCatalog(newCatalog)
        Me._CalcultatedBusinessItem = Nothing
        Me._IsBusinessItemAlreadyCalculated = False
        Me._IsChangingCatalog = False
    End Sub

    Public ReadOnly Property IsSelectAll As Boolean
        Get
            If TypeOf Me.Value Is IExpression Then
                Return Me.Cast(Of IExpression).IsSelectAll
            Else
                ' Compares by reference with the shared SelectAll marker, which the Value setter
                ' stores for select-all expressions.
                Return Me.Value Is Sydadex.Sql.SelectAll.Value
            End If
        End Get
    End Property

    Private _Catalog As ICommonCatalog
    Public Overridable Property Catalog As ICommonCatalog
        Get
            ' An own catalog wins; otherwise the lookup walks up the parent chain, so a root's
            ' catalog reaches every descendant without one.
            If Me._Catalog IsNot Nothing Then
                Return Me._Catalog
            Else
                Return If(Me.ParentExpression IsNot Nothing, Me.ParentExpression.Catalog, Nothing)
            End If
        End Get
        Set(value As ICommonCatalog)
            Me._Catalog = value
            Me.ChangeCatalog(value)
        End Set
    End Property
    Private Property ICatalog_Catalog As ICatalog Implements IExpression.Catalog
        Get
            ' Predicates report their own catalog, while other nodes report the catalog of what
            ' they wrap, so a plain constant reports Nothing.
            If TypeOf Me Is PredicateBase Then
                Return Me.Catalog
            ElseIf TypeOf Me.Value Is IExpression Then
                Return CType(Me.Value, IExpression).Catalog
            ElseIf TypeOf Me.Value Is ICommonBusinessItem Then
                Return CType(Me.Value, ICommonBusinessItem).Catalog
            Else
                Return Nothing
            End If
        End Get
        Set(value As ICatalog)
            ' Guards against a node that wraps itself, which would recurse without end.
            If Me.Value IsNot Me Then
                If TypeOf Me.Value Is SydadexExpression Then
                    CType(Me.Value, SydadexExpression).ChangeCatalog(value)
                ElseIf TypeOf Me.Value Is IExpression OrElse TypeOf Me.Value Is ICommonBusinessItem Then
                    ' Value is rebuilt by parsing this expression's SydadexSqlWithGuids
                    ' against the new catalog, which runs the Value setter.
                    Me.Value = CType(Me, IExpression).SydadexSqlWithGuids.ToExpression(value)
                End If
            End If
        End Set
    End Property

    Private _ParameterDependent As IParameterDependent
    Public Property ParameterDependent As IParameterDependent
        Get
            ' Resolved like Catalog: own value first, then up the parent chain.
            If Me._ParameterDependent IsNot Nothing Then Return Me._ParameterDependent
            Return If(Me.ParentExpression IsNot Nothing, Me.ParentExpression.ParameterDependent, Nothing)
        End Get
        Set(value As IParameterDependent)
            Me._ParameterDependent = value
        End Set
    End Property

    Public Event ExpressionChanged(sender As SydadexExpression)

    'value usado para agrupar el value sin tener que hacerlo con el multipredicate ni condicionado al paréntesis de where1'
    Protected UpdatingValue As Boolean
    Private _Value As Object 'no se puede tipar porque puede ser un string'
    Public Property Value As Object Implements IExpression.Value
        Get
            Return Me._Value
        End Get
        Set(value As Object)
            ' Suppresses ExpressionChanged, including notifications from the where clause's
            ' RequestUpdateEvent, while the clause is rewritten below.
            UpdatingValue = True
            If Me.WhereClause IsNot Nothing Then
                ' An incoming expression with its own filter drives this node's where clause. The
                ' filter type is copied, and predicates are replaced only when the current clause,
                ' reparsed against the incoming catalog, is not equivalent to the filter. Any
                ' other value empties the clause.
                If TypeOf value Is IExpression AndAlso CType(value, IExpression).ExpressionFilter IsNot Nothing Then
                    With CType(value, IExpression)
                        Dim ExpVariableWhereSql$ = Me.WhereClause.SydadexSql.TryToExpression(.Catalog)?.SydadexSql()
                        Me.FilterType = .ExpressionFilterType
                        If ExpVariableWhereSql Is Nothing OrElse Not ExpVariableWhereSql.EsEquivalente(.ExpressionFilter.SydadexSql.ToExpression(.Catalog).SydadexSql) Then
                            Me.WhereClause.UpdateMultiPredicate(.ExpressionFilter)
                        End If
                    End With
                Else
                    Me.WhereClause.Predicados.Clear()
                End If
            End If
            ' Non-expressions and predicates are stored as given; other expressions are collapsed
            ' below.
            If Not TypeOf (value) Is IExpression Then
                Me._Value = value

            ElseIf TypeOf (value) Is PredicateBase Then
                Me._Value = value

            Else
                Dim MyExpression As IExpression = value
                ' With a where clause present, the filter already lives in that clause, so the
                ' expression's ExpressionFiltered part is stored instead.
                If Me.WhereClause IsNot Nothing AndAlso MyExpression.ExpressionFiltered IsNot Nothing Then
                    MyExpression = MyExpression.ExpressionFiltered
                End If

                ' Checked in this order: a constant becomes its raw value, a business item becomes
                ' the item, select-all becomes the shared marker and null becomes DBNull.Value;
                ' only anything else stays an expression.
                If MyExpression.IsConstant Then
                    Me._Value = MyExpression.GetExpressionValue
                ElseIf MyExpression.IsBusinessItem Then
                    Me._Value = MyExpression.BusinessItem
                ElseIf MyExpression.IsSelectAll Then
                    Me._Value = Sql.SelectAll.Value
                ElseIf MyExpression.IsNull Then
                    Me._Value = DBNull.Value
                Else
                    Me._Value = MyExpression
                End If
            End If

            Me._CalcultatedBusinessItem = Nothing
            Me._IsBusinessItemAlreadyCalculated = False

            Me.RaisePropertyChanged(NameOf(Me.Value))
            Me.RaisePropertyChanged(NameOf(Me.WhereClause))
            ' Cleared before RaiseExpressionChanged, otherwise this final notification would be
            ' swallowed as well.
            UpdatingValue = False
            Me.RaiseExpressionChanged()
        End Set
    End Property

    ''' <summary>
    ''' Defaults to none; the ParentExpression setter replaces none with a real joiner when a where
    ''' clause exists.
    ''' </summary>
    Public Property FilterType As FilterType = FilterType.none Implements IExpression.FilterType

    Private _WhereClause As MultiPredicateBase
    Public Property WhereClause As MultiPredicateBase Implements IExpression.WhereClause
        Get
            Return Me._WhereClause
        End Get
        Protected Set(value As MultiPredicateBase)
            ' Unhooks the old clause first so it no longer triggers this node's ExpressionChanged.
            If Me._WhereClause IsNot Nothing Then RemoveHandler Me.WhereClause.RequestUpdateEvent, AddressOf Me.RaiseExpressionChanged
            Me._WhereClause = value 'lo quitamos para que no se vuelva a monitorizar el listado de predicados'
            If value IsNot Nothing Then
                ' Links the clause back to this node before subscribing to its update requests.
                Me.WhereClause.ParentExpression = Me
                AddHandler Me.WhereClause.RequestUpdateEvent, AddressOf Me.RaiseExpressionChanged
            Else
                ' Nothing assigns the enum's zero value.
                Me.FilterType = Nothing
            End If
        End Set
    End Property

    Public ReadOnly Property EsIndicador As Boolean
        Get
            Return Me.IsMeasure(Me.FindEngineContext)
        End Get
    End Property

    ''' <summary> Devuelve el EngineContext de la Expression </summary>
    ''' <returns>EngineContext</returns>
    ''' <remarks></remarks>
    Function FindEngineContext() As EngineContext
        Dim ParameterDependent As Common.IParameterDependent = Me.ParameterDependent
        ' Returns Nothing when no ParameterDependent is found here or up the parent chain, and
        ' EsIndicador passes that straight to IsMeasure.
        If ParameterDependent Is Nothing Then Return Nothing Else Return ParameterDependent.EngineContext
    End Function

    Sub New()
    End Sub
    Sub New(multipred As MultiPredicateBase)
        Me.WhereClause = multipred
    End Sub
    Sub New(value As Object)
        Me.Value = value
    End Sub
    Sub New(value As Object, multipred As MultiPredicateBase)
        ' The where clause is attached first so the Value setter can sync it from the value's
        ' filter.
        Me.New(multipred)
        Me.Value = value
    End Sub

    Public Function WhereClauseIsNullOrEmpty() As Boolean
        ' Disabled predicates don't count, so a clause whose predicates are all disabled renders
        ' as no filter at all.
        Return Me.WhereClause Is Nothing OrElse Me.WhereClause.Predicados.Count = 0 OrElse Me.WhereClause.Predicados.Where(Function(p) p.IsEnabled).Count = 0
    End Function

    ''' <summary> Convierte la expresión a SydadexSql </summary>
    ''' <returns>String</returns>
    Public Overridable Function SydadexSql() As String Implements ISydadexSql.SydadexSql
        Dim Exp As String = ExtensionesGenerales.ObjectToSqlFormat(Me.Value) 'Consigue el formato dependiendo del tipo de valor'
        ' Value "A" with clause W renders as "A" with no enabled predicates, as "(A) <joiner> (W)"
        ' when BusinessItem is Nothing, and as "A <joiner> (W)" otherwise, where the joiner comes
        ' from FilterType.SydadexSql.
        If Me.WhereClauseIsNullOrEmpty Then
            Return Exp
        Else
            If Me.BusinessItem Is Nothing Then 'No puede haber where clause, porque el predicado ya tendría expression where'
                Return $"({Exp}) {Me.FilterType.SydadexSql()} ({Me.WhereClause.SydadexSql()})"
            Else
                Return $"{Exp} {Me.FilterType.SydadexSql()} ({Me.WhereClause.SydadexSql()})"
            End If
        End If
    End Function
    Public Overridable Function ToReadableString() As String
        Dim ELementString As String = String.Empty
        ' Preference order: the business item's localized name, then a nested expression's SQL
        ' without guids, then Value.ToString, else an empty string.
        If Me.BusinessItem IsNot Nothing Then
            ELementString = Me.BusinessItem.CurrentLocalizedName
        ElseIf TypeOf Me.Value Is IExpression Then
            ELementString = CType(Me.Value, IExpression).SydadexSqlWithoutGuids
        ElseIf Me.Value IsNot Nothing Then
            ELementString = Me.Value.ToString
        End If
        If Not Me.WhereClauseIsNullOrEmpty() Then
            ' The normalized where clause is appended after a single space, and only when it has
            ' enabled predicates.
            ELementString = $"{ELementString} {Me.WhereClause.NormalizarPorElPrimerFiltro}"
        End If
        Return ELementString
    End Function


    Public Overridable Function ToShortReadableString() As String
        Return Me.ToReadableString
    End Function

    Protected Overridable Sub RaiseExpressionChanged(sender As Object, e As EventArgs)
        Me.RaiseExpressionChanged()
    End Sub
    Protected Overridable Sub RaiseExpressionChanged()
        ' Either flag blocks the event, so nothing is raised during a Value assignment or a
        ' catalog change.
        If Not Me.UpdatingValue AndAlso Not Me._IsChangingCatalog Then
            RaiseEvent ExpressionChanged(Me)
        End If
    End Sub

    Public Overrides Function ToString() As String
        Return Me.ToReadableString
    End Function
End Class

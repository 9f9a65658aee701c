' Combines child predicates under one union type. UnionType and TipoFiltro share one field.
' SubPredicates and Predicados return the same collection, and setting SubPredicates refills that
' collection instead of replacing it. Nothing here assigns _Predicados, so a derived class must
' create it before Predicados is read.
Imports Sydadex.Sql

<SerializationPriority(3)>
Public MustInherit Class MultiPredicateBase
    Inherits PredicateBase
    Implements IQueryMultiPredicate

    Public Property UnionType As TiposUnionFiltros Implements IQueryMultiPredicate.UnionType
        Get
            Return _TipoFiltro
        End Get
        Set(value As TiposUnionFiltros)
            _TipoFiltro = value
            RaisePropertyChanged("TipoFiltro")
        End Set
    End Property

    ''' <summary>
    ''' Old name of UnionType (the name its change is notified under).
    ''' </summary>
    <NoSerialize>
    Public Property TipoFiltro As TiposUnionFiltros
        Get
            Return UnionType
        End Get
        Set(value As TiposUnionFiltros)
            UnionType = value
        End Set
    End Property

    Public Property SubPredicates As IEnumerable(Of IQueryPredicateBase) Implements IQueryMultiPredicate.SubPredicates
        Get
            Return Predicados
        End Get
        Set(value As IEnumerable(Of IQueryPredicateBase))
            ' Cast is lazy. An element that is not a PredicateBase fails when ReplacePredicates
            ' enumerates it, and a Nothing value fails at once.
            Me.Predicados.ReplacePredicates(value.Cast(Of PredicateBase))
        End Set
    End Property

    Public ReadOnly Property Predicados As PredicateCollection
        Get
            Return _Predicados
        End Get
    End Property

    Public Overrides Sub ChangeCatalog(newCatalog As ICommonCatalog)
        MyBase.ChangeCatalog(newCatalog)
        Predicados.ForEach(Sub(p) p.ChangeCatalog(newCatalog))
    End Sub

    ''' <summary>
    ''' Nothing empties the node. A plain predicate goes to ReplacePredicates, with And or Or chosen
    ''' by this object's own IsMultiPredicateOr rather than by the argument. Another
    ''' MultiPredicateBase has its union type and children copied. Any other expression changes
    ''' nothing.
    ''' </summary>
    Public Sub UpdateMultiPredicate(predicate As IExpression)
        If predicate Is Nothing Then
            UnionType = Nothing
            Predicados.Clear()
        ElseIf predicate.IsPredicate Then
            UnionType = If(Me.IsMultiPredicateOr, TiposUnionFiltros.Or, TiposUnionFiltros.And)
            Predicados.ReplacePredicates(predicate)
        ElseIf TypeOf predicate Is MultiPredicateBase Then
            UnionType = (CType(predicate, MultiPredicateBase)).UnionType
            Predicados.ReplacePredicates(CType(predicate, MultiPredicateBase).Predicados)
        End If
    End Sub

#Region " Miembros "

    ' Sólo para MultiPredicates
    Private _TipoFiltro As TiposUnionFiltros
    Protected _Predicados As PredicateCollection

#End Region

#Region " Constructores "

    Protected Sub New()
    End Sub

#End Region


End Class

' Keeps an observable list of predicates in which each member's parent link, parent expression and
' update-request handler track its membership. Single insertions and removals go through the
' overridden InsertItem and RemoveItem, so the base class raises one notification per item. Bulk
' operations edit Items directly and then raise one Count change and one Reset. Requests from
' subscribed predicates and the collection's own CollectionChanged are both relayed as
' SolicitudActualizarEvent. Subclasses decide how outside objects become predicates.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports Sydadex.Sql

Public MustInherit Class PredicateCollection
    Inherits ObservableCollection(Of PredicateBase)
    Private ReadOnly ParentExpression As SydadexExpression

#Region "Constructors"
    Public Sub New(ByVal exp As SydadexExpression)
        MyBase.New()
        ParentExpression = exp
    End Sub

#End Region

#Region "Insert"
    Protected Overrides Sub InsertItem(ByVal i As Integer, ByVal p As PredicateBase)
        SuscribirseAEventosPredicado(p)
        MyBase.InsertItem(i, p)
    End Sub

    Public Sub AddPredicate(ByVal p As PredicateBase)
        MyBase.Add(p)
    End Sub
#End Region

    ''' <summary>
    ''' The new predicate is inserted at the old one's index, and the old one is then removed by
    ''' reference, so the new one keeps that position. oldPredicate must be present, because IndexOf
    ''' returns -1 otherwise and the insert throws. A single Replace notification is raised.
    ''' </summary>
    Public Sub Replace(ByVal oldPredicate As PredicateBase, ByVal newPredicate As PredicateBase)
        DescribirseAEventosPredicado(oldPredicate)
        Items.Insert(IndexOf(oldPredicate), newPredicate)
        SuscribirseAEventosPredicado(newPredicate)
        Items.Remove(oldPredicate)
        OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Replace, newPredicate, oldPredicate))
    End Sub

    Public Sub ReplaceForRange(ByVal oldPredicate As PredicateBase, ByVal newPredicates As IEnumerable(Of PredicateBase))
        Dim indice = IndexOf(oldPredicate)
        DescribirseAEventosPredicado(oldPredicate)
        ' Inserting the reversed sequence at one fixed index keeps the original order. For
        ' example, with [A,B] at index 2, B goes to 2 and then A goes to 2, giving A,B at 2 and 3.
        ' The old predicate shifts to 4 and is then removed.
        For Each predicado In newPredicates.Reverse
            Items.Insert(indice, predicado)
            SuscribirseAEventosPredicado(predicado)
        Next
        Items.Remove(oldPredicate)
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Count)))
        OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
    End Sub

#Region "AddRange"
    ''' <summary>
    ''' Members are unsubscribed before Items.Clear, which raises no notification by itself. A
    ''' multi-predicate is flattened into its Predicados and announced with Reset. A single
    ''' predicate goes through Add and raises an Add event. A Nothing result leaves the collection
    ''' empty.
    ''' </summary>
    Friend Sub ReplacePredicates(ByVal predicate As Sql.IExpression)
        For Each p In Items
            DescribirseAEventosPredicado(p)
        Next
        Items.Clear()
        Dim predicadoBase = TryNewPredicateFrom(predicate)
        If TypeOf predicadoBase Is MultiPredicateBase Then
            AddRange(DirectCast(predicadoBase, MultiPredicateBase))
        ElseIf predicadoBase IsNot Nothing Then
            AddPredicate(predicadoBase)
        End If
    End Sub

    Protected MustOverride Function TryNewPredicateFrom(ByVal obj As Object) As PredicateBase

    Public Sub ReplacePredicates(ByVal predicates As IEnumerable(Of PredicateBase))
        For Each p In Items
            DescribirseAEventosPredicado(p)
        Next
        Items.Clear()
        AddRange(predicates)
    End Sub

    Public MustOverride Sub AddPredicate(objf As ObjetoFiltrado)
    Public MustOverride Sub AddPredicate(o As ICommonBusinessItem)

    Public Sub AddRange(ByVal multipredicate As MultiPredicateBase)
        AddRange(multipredicate.Predicados)
    End Sub

    Public Sub AddRange(ByVal predicates As IEnumerable(Of PredicateBase))
        For Each p In predicates
            Items.Add(p)
            SuscribirseAEventosPredicado(p)
        Next
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Count)))
        OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
    End Sub
#End Region

#Region "Remove"
    ''' <summary>
    ''' The item is unsubscribed while it can still be read at this index.
    ''' </summary>
    Protected Overrides Sub RemoveItem(index As Integer)
        DescribirseAEventosPredicado(Me.Item(index))
        MyBase.RemoveItem(index)
    End Sub
#End Region

#Region "Notificaciones"
    Private Sub SuscribirseAEventosPredicado(ByVal p As PredicateBase)
        ' Detaching from the previous parent first means a predicate is hooked to at most one
        ' collection.
        If p.Padre IsNot Nothing Then p.Padre.DescribirseAEventosPredicado(p)
        p.Padre = Me
        p.ParentExpression = Me.ParentExpression
        AddHandler p.RequestUpdateEvent, AddressOf LanzarSolicitudActualizar
    End Sub

    Private Sub DescribirseAEventosPredicado(ByVal p As PredicateBase)
        ' Padre is cleared only if it still points here, so a predicate already adopted by another
        ' collection keeps its new parent.
        If p.Padre Is Me Then p.Padre = Nothing
        RemoveHandler p.RequestUpdateEvent, AddressOf LanzarSolicitudActualizar
    End Sub

    Public Event SolicitudActualizarEvent As EventHandler

    ''' <summary>
    ''' Handles MyBase.CollectionChanged, so structural changes also reach listeners, with the
    ''' collection as sender.
    ''' </summary>
    Private Sub LanzarSolicitudActualizar(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.CollectionChanged
        RaiseEvent SolicitudActualizarEvent(sender, e)
    End Sub

#End Region

#Region "Diccionario"

    ''' <summary>
    ''' Matches on SydadexSql text equivalence, not on reference. Returns the first match or
    ''' Nothing.
    ''' </summary>
    Public Function FindEquivalentPredicate(ByVal p As PredicateBase) As PredicateBase
        Dim sydadexSQL As String = p.SydadexSql()
        Return Me.FirstOrDefault(Function(pred As PredicateBase) pred.SydadexSql().EsEquivalente(sydadexSQL))
    End Function

#End Region

End Class

<SerializationPriority(4)>
Public Class PredicateSelectedRow
    Inherits Predicate

    ''' <summary>
    ''' The SQL text is parsed against the same catalog that the predicate then keeps.
    ''' </summary>
    Public Sub New(sydadexSql As String, cat As ICommonCatalog)
        MyBase.New(sydadexSql.ToExpression(cat))
        Catalog = cat
    End Sub

End Class

' A WPF dialog panel that lists the predicates of a MultiPredicate and lets the user add, edit,
' enable or disable, invert and delete them, and, when a Query is supplied, edit that query's
' final filter. The shared ShowDialog overloads build the panel and open it through
' VentanaBase.MostrarVentana, returning that call's Boolean result. The constructor stores the
' query, the sheet and the sheet's report, points DataTarget at the multipredicate's predicate
' collection, attaches a SortableListHelper to the list control and finally sets DataContext to a
' Clon wrapper. The per-predicate commands take the row's predicate as their parameter and can run
' only when it is non-null.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ValmeZo
Imports DorsaVel.Paneles

Namespace Reports

Partial Public Class PanelPredicatesManagement
    Inherits PanelBase
    Implements ISortableListControl(Of PredicateBase)

#Region "Propiedades"

    Private _Predicates As ObservableCollection(Of PredicateBase)
    ''' <summary>
    ''' Colección de predicados a editar
    ''' </summary>
    Public Property DataTarget As ObservableCollection(Of PredicateBase) Implements ISortableListControl(Of PredicateBase).DataTarget
        Get
            Return _Predicates
        End Get
        Set(TheValue As ObservableCollection(Of PredicateBase))
            _Predicates = TheValue
        End Set
    End Property

    ''' <summary>
    ''' The list shown: the default view of DataTarget, which the search box (PanelBuscador) filters.
    ''' </summary>
    Public ReadOnly Property FilteredSource As ComponentModel.ICollectionView
        Get
            ' WPF returns the same default view for the same collection instance, so a filter set
            ' on this view also affects other bindings that use the default view of DataTarget.
            Return CollectionViewSource.GetDefaultView(DataTarget)
        End Get
    End Property

    ''' <summary>
    ''' The wrapper the panel is bound through (its DataContext), for the buttons' bar.
    ''' </summary>
    Public ReadOnly Property Clon As Clon
        Get
            Return TryCast(DataContext, Clon)
        End Get
    End Property

    Private _SelectedPredicate As PredicateBase
    ''' <summary>
    ''' Predicado seleccionado en la lista
    ''' </summary>
    Public Property SelectedPredicate As PredicateBase
        Get
            Return _SelectedPredicate
        End Get
        Set(TheValue As PredicateBase)
            _SelectedPredicate = TheValue
            ' Bound delete buttons re-query whether the command can run each time the selection
            ' changes.
            DeletePredicateCommand.RaiseCanExecuteChanged()
        End Set
    End Property

    Public ReadOnly Property FinalFilter As String
        Get
            ' The null-conditional chain yields Nothing when there is no query or the query has no
            ' final filter; otherwise it yields the text produced by CronoSql.
            Return If(Query?.FinalFilter?.CronoSql(), Nothing)
        End Get
    End Property

    Private _Query As Query
    Public ReadOnly Property Query As Query
        Get
            Return _Query
        End Get
    End Property

    Private _Report As IReport
    Public ReadOnly Property Report As IReport
        Get
            Return _Report
        End Get
    End Property

    Private _Sheet As ISheet
    Public ReadOnly Property Sheet As ISheet
        Get
            Return _Sheet
        End Get
    End Property

#End Region
#Region "Constructor"

    Private Sub New(multipredicate As MultiPredicate, query As Query, sheet As ISheet)
        MyBase.New(Global.ValmeZo.Language.Literals.ManageFilters)
        Me.InitializeComponent()
        Me._Query = query
        Me._Sheet = sheet
        ' With no sheet the report is Nothing too, and that Nothing is what PredicateProperties
        ' passes on when editing a predicate.
        Me._Report = sheet?.Report
        Me.Multipredicate = multipredicate
        ' The list is set before the helper is created, so the helper receives a panel whose
        ' DataTarget is already the multipredicate's collection.
        DataTarget = multipredicate.Predicados

        ' Passes the panel as the ISortableListControl together with the predicateList control it
        ' works on.
        Dim tmp As New SortableListHelper(Of PredicateBase)(Me, predicateList)

        ' Without a query the final-filter command cannot run, so a smaller start size is used;
        ' with a query the panel opens at 600 by 550.
        If query Is Nothing Then
            Me.StartSize = New Size(375, 450)
        Else
            Me.StartSize = New Size(600, 550)
        End If

        Me.AcceptIconVisible = False
        Me.MostrarBtnCancelar = False

        ' DataContext is assigned last, after the query, sheet and list are in place, so bindings
        ' resolve against the fully built panel.
        Me.DataContext = New Clon(Me)
    End Sub

#End Region
#Region "NewPredicate"


    Private ReadOnly Multipredicate As MultiPredicate
    Private _NewPredicateCommand As New Comando(Sub() NewPredicate())
    Public ReadOnly Property NewPredicateCommand() As Comando
        Get
            Return _NewPredicateCommand
        End Get
    End Property

    Private Sub NewPredicate()
        ' A Nothing result leaves the collection unchanged; otherwise the predicate is appended
        ' through AddPredicate.
        Dim newPred As PredicateBase = PanelNewPredicate.NewPredicate(Multipredicate.Catalog, Sheet)
        If newPred IsNot Nothing Then
            Multipredicate.Predicados.AddPredicate(newPred)
        End If
    End Sub

#End Region
#Region "PredicateProperties"

    Private _PredicatePropertiesCommand As New Comando(Sub(a) PredicateProperties(a), Function(pred As Object) pred IsNot Nothing)
    Public ReadOnly Property PredicatePropertiesCommand() As Comando
        Get
            Return _PredicatePropertiesCommand
        End Get
    End Property

    Private Sub PredicateProperties(pred As PredicateBase)
        PanelPropiedadesFiltro.AbrirModificarFiltro(pred, Me.Report)
    End Sub

#End Region
#Region "ChangeIsEnabled"
    Private _ChangeIsEnabledCommand As New Comando(Sub(x) ChangeIsEnabled(x), Function(pred As Object) pred IsNot Nothing)
    Public ReadOnly Property ChangeIsEnabledCommand() As Comando
        Get
            Return _ChangeIsEnabledCommand
        End Get
    End Property

    Private Sub ChangeIsEnabled(pred As PredicateBase)
        ' Toggling enabled always clears inversion; for example, an enabled, inverted predicate
        ' becomes disabled and not inverted.
        pred.IsEnabled = Not pred.IsEnabled
        pred.IsInverted = False
    End Sub
#End Region
#Region "ToggleInverted"
    Private _ToggleInvertedCommand As New Comando(Sub(x) SetInverted(x), Function(pred As Object) pred IsNot Nothing)
    Public ReadOnly Property ToggleInvertedCommand() As Comando
        Get
            Return _ToggleInvertedCommand
        End Get
    End Property

    Private Sub SetInverted(pred As PredicateBase)
        ' Inverting always enables the predicate; for example, a disabled, non-inverted predicate
        ' becomes enabled and inverted.
        pred.IsInverted = Not pred.IsInverted
        pred.IsEnabled = True
    End Sub

#End Region
#Region "DeletePredicate"

    Private _DeletePredicateCommand As New Comando(Sub(a) DeletePredicate(a), Function(pred As Object) pred IsNot Nothing)
    Public ReadOnly Property DeletePredicateCommand() As Comando
        Get
            Return _DeletePredicateCommand
        End Get
    End Property

    Private Sub DeletePredicate(pred As Predicate)
        ' The predicate is deleted only when the user answers yes to a question that quotes its
        ' readable text.
        If UserInteraction.Question(String.Format(Global.ValmeZo.Language.Literals.AskWantDeleteFilterParameterBetweenQuotes, pred.ToReadableString)) Then
            pred.Delete()
        End If
    End Sub

#End Region
#Region "EditFinalFilter"

    ''' <summary>
    ''' This command can run only when the panel was opened through ShowDialog(query).
    ''' </summary>
    Private _EditFinalFilterCommand As New Comando(Sub() PanelFinalFilter.Show(Query), Function() Query IsNot Nothing)
    Public ReadOnly Property EditFinalFilterCommand() As Comando
        Get
            Return _EditFinalFilterCommand
        End Get
    End Property

#End Region
#Region "ShowDialog"

    Public Overloads Shared Function ShowDialog(multipredicate As MultiPredicate, Optional sheet As ISheet = Nothing) As Boolean
        Return ShowDialog(multipredicate, Nothing, sheet)
    End Function

    Public Overloads Shared Function ShowDialog(query As Query) As Boolean
        ' The query's own predicates are edited and the query is kept for the final filter; no
        ' sheet is passed, so Report is Nothing.
        Return ShowDialog(query.Predicates, query, Nothing)
    End Function

    Private Overloads Shared Function ShowDialog(multipredicate As MultiPredicate, query As Query, sheet As ISheet) As Boolean
        Dim p As New PanelPredicatesManagement(multipredicate, query, sheet)

        Return VentanaBase.MostrarVentana(p)
    End Function

#End Region

    Private Sub ListViewItem_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        Dim pred As ListViewItem = DirectCast(sender, ListViewItem)
        ' The row's DataContext is the predicate bound to it, so a double-click opens the same
        ' properties editor as PredicatePropertiesCommand.
        PredicateProperties(pred.DataContext)
    End Sub

End Class

End Namespace

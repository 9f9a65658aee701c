' Builds and shows the filter items of a report: the TopFilter, the query's final filter and the
' MultiPredicate's predicates are combined into ActualItems, which the template displays and
' PredicatesContainerItemTemplateSelector matches to templates by item type. Changing
' MultiPredicate, TopFilter or Query, or a FinalFilterChanged event from the query, rebuilds
' ActualItems. Each rebuild, sheet change or visibility change queues a recount of the visible
' PredicateBoxBase descendants into VisiblePredicatesCount, which may only be bound
' OneWayToSource. Drops and context menus are delegated to the MultiPredicate, and catalog
' language changes reach each RibbonPredicateBox only while the control is loaded.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Threading
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql

Namespace Reports
    Public Class PredicatesContainer
        Inherits Control
        ''' <summary>
        ''' The resource keyed by this type in the loaded dictionary becomes the default Template
        ''' for every instance, so the XAML must exist at that pack URI when the type is first used.
        ''' </summary>
        Shared Sub New()
            Dim res As ResourceDictionary = New ResourceDictionary() With {.Source = New Uri("pack://application:,,,/DorsaVel;component/EditorConsulta/Controls/PredicatesContainerTemplate.xaml", UriKind.Absolute)}
            TemplateProperty.OverrideMetadata(GetType(PredicatesContainer), New FrameworkPropertyMetadata(res.Item(GetType(PredicatesContainer))))
        End Sub

        Private Shared ReadOnly IsReadOnlyProperty As DependencyProperty = DependencyProperty.Register("IsReadOnly", GetType(Boolean), GetType(PredicatesContainer))
        Public Property IsReadOnly As Boolean
            Get
                Return GetValue(IsReadOnlyProperty)
            End Get
            Set(value As Boolean)
                SetValue(IsReadOnlyProperty, value)
            End Set
        End Property
        ''' <summary>
        ''' The local flag wins; otherwise the dashboard decides, looking at Panel before Sheet,
        ''' while the Dashboard property looks at Sheet before Panel.
        ''' </summary>
        Public ReadOnly Property ActualIsReadOnly As Boolean
            Get
                If Panel IsNot Nothing Then
                    Return IsReadOnly OrElse Panel.Dashboard.IsReadOnly
                ElseIf Sheet IsNot Nothing Then
                    Return IsReadOnly OrElse Sheet.Dashboard.IsReadOnly
                Else
                    Return IsReadOnly
                End If
            End Get
        End Property
        ''' <summary>
        ''' Defaults to 400.
        ''' </summary>
        Public Shared ReadOnly MaxCalculatedWidthProperty As DependencyProperty = DependencyProperty.Register("MaxCalculatedWidth", GetType(Double), GetType(PredicatesContainer), New FrameworkPropertyMetadata(400.0R))
        Public Property MaxCalculatedWidth As Double
            Get
                Return GetValue(MaxCalculatedWidthProperty)
            End Get
            Set(value As Double)
                SetValue(MaxCalculatedWidthProperty, value)
            End Set
        End Property
        ''' <summary>
        ''' Defaults to 3.
        ''' </summary>
        Public Shared ReadOnly RowCountProperty As DependencyProperty = DependencyProperty.Register("RowCount", GetType(Integer), GetType(PredicatesContainer), New FrameworkPropertyMetadata(3))
        Public Property RowCount As Integer
            Get
                Return GetValue(RowCountProperty)
            End Get
            Set(value As Integer)
                SetValue(RowCountProperty, value)
            End Set
        End Property
        Public Shared ReadOnly MultiPredicateProperty As DependencyProperty = DependencyProperty.Register("MultiPredicate", GetType(MultiPredicate), GetType(PredicatesContainer), New FrameworkPropertyMetadata(AddressOf OnMultipredicateChanged))
        Public Property MultiPredicate As MultiPredicate
            Get
                Return GetValue(MultiPredicateProperty)
            End Get
            Set(value As MultiPredicate)
                SetValue(MultiPredicateProperty, value)
            End Set
        End Property
        ''' <summary>
        ''' Moves the RequestUpdateEvent subscription from the old MultiPredicate to the new one, so
        ''' only the current object can trigger recounts, then rebuilds the items.
        ''' </summary>
        Private Shared Sub OnMultipredicateChanged(pc As PredicatesContainer, e As DependencyPropertyChangedEventArgs)
            If e.OldValue IsNot Nothing Then
                RemoveHandler CType(e.OldValue, MultiPredicate).RequestUpdateEvent, AddressOf pc.OnMultipredicateSolicitudActualizar
            End If
            If e.NewValue IsNot Nothing Then
                AddHandler pc.MultiPredicate.RequestUpdateEvent, AddressOf pc.OnMultipredicateSolicitudActualizar
            End If
            pc.SetActualItems()
        End Sub
        Public Shared ReadOnly SheetProperty As DependencyProperty = DependencyProperty.Register("Sheet", GetType(ISheet), GetType(PredicatesContainer), New FrameworkPropertyMetadata(AddressOf OnSheetChanged))
        Public Property Sheet As ISheet
            Get
                Return GetValue(SheetProperty)
            End Get
            Set(value As ISheet)
                SetValue(SheetProperty, value)
            End Set
        End Property
        ''' <summary>
        ''' A new sheet leaves ActualItems as they are and only recounts the visible boxes.
        ''' </summary>
        Private Shared Sub OnSheetChanged(pc As PredicatesContainer, e As DependencyPropertyChangedEventArgs)
            pc.CalculateVisiblePredicates()
        End Sub
        Private Shared ReadOnly PanelProperty As DependencyProperty = DependencyProperty.Register("Panel", GetType(IPanel), GetType(PredicatesContainer))
        Public Property Panel As IPanel
            Get
                Return GetValue(PanelProperty)
            End Get
            Set(value As IPanel)
                SetValue(PanelProperty, value)
            End Set
        End Property
        Private Shared ReadOnly TopFilterProperty As DependencyProperty = DependencyProperty.Register("TopFilter", GetType(TopFilter), GetType(PredicatesContainer), New FrameworkPropertyMetadata(AddressOf OnTopFilterPropertyChanged))
        Public Property TopFilter As TopFilter
            Get
                Return GetValue(TopFilterProperty)
            End Get
            Set(value As TopFilter)
                SetValue(TopFilterProperty, value)
            End Set
        End Property
        Private Shared Sub OnTopFilterPropertyChanged(pc As PredicatesContainer, e As DependencyPropertyChangedEventArgs)
            pc.SetActualItems()
        End Sub
        Private Shared ReadOnly QueryProperty As DependencyProperty = DependencyProperty.Register("Query", GetType(Query), GetType(PredicatesContainer), New FrameworkPropertyMetadata(AddressOf OnQueryPropertyChanged))
        Public Property Query As Query
            Get
                Return GetValue(QueryProperty)
            End Get
            Set(value As Query)
                SetValue(QueryProperty, value)
            End Set
        End Property
        Private Shared Sub OnQueryPropertyChanged(pc As PredicatesContainer, e As DependencyPropertyChangedEventArgs)
            If e.OldValue IsNot Nothing Then pc.UnsubscribeQueryEvents(CType(e.OldValue, Query))
            If e.NewValue IsNot Nothing Then pc.SubscribeQueryEvents(CType(e.NewValue, Query))
            pc.SetActualItems()
        End Sub
        ''' <summary>
        ''' Written only through SetValue in CalculateVisiblePredicates; the CLR setter throws, and
        ''' OnApplyTemplate rejects any binding that is not OneWayToSource.
        ''' </summary>
        Private Shared ReadOnly VisiblePredicatesCountProperty As DependencyProperty = DependencyProperty.Register("VisiblePredicatesCount", GetType(Integer), GetType(PredicatesContainer), New FrameworkPropertyMetadata())
        Public Property VisiblePredicatesCount As Integer
            Get
                Return GetValue(VisiblePredicatesCountProperty)
            End Get
            Set(value As Integer)
                Throw New CronoException(String.Format(Literals.ThePropertyParameterIsReadOnlyAndItsValueCannotBeSetExternally, NameOf(VisiblePredicatesCount)))
            End Set
        End Property
        ''' <summary>
        ''' Registered with a key so that only the private setter can replace the collection.
        ''' </summary>
        Private Shared ReadOnly ActualItemsPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("ActualItems", GetType(CompositeCollection), GetType(PredicatesContainer), New FrameworkPropertyMetadata())
        Private Shared ReadOnly ActualItemsProperty As DependencyProperty = ActualItemsPropertyKey.DependencyProperty
        Public Property ActualItems As CompositeCollection
            Get
                Return GetValue(ActualItemsProperty)
            End Get
            Private Set(value As CompositeCollection)
                SetValue(ActualItemsPropertyKey, value)
            End Set
        End Property

        ''' <summary>
        ''' Sheet has priority over Panel; Nothing when neither is set.
        ''' </summary>
        Public ReadOnly Property Dashboard As IDashboard
            Get
                If Me.Sheet IsNot Nothing Then
                    Return Me.Sheet.Dashboard
                ElseIf Me.Panel IsNot Nothing Then
                    Return Me.Panel.Dashboard
                Else
                    Return Nothing
                End If
            End Get
        End Property
        ''' <summary>
        ''' Needed for WPF to deliver drag and drop events to OnDrop.
        ''' </summary>
        Sub New()
            AllowDrop = True
        End Sub
        Public Overrides Sub OnApplyTemplate()
            MyBase.OnApplyTemplate()
            ' With no binding, b is Nothing, the lifted comparison yields Nothing and the If does
            ' not throw; a binding in TwoWay mode compares as True and throws.
            Dim b As BindingExpression = Me.GetBindingExpression(PredicatesContainer.VisiblePredicatesCountProperty)
            If b?.ParentBinding?.Mode <> BindingMode.OneWayToSource Then Throw New CronoException(String.Format(Literals.ThePropertyParameterIsReadOnlyAndCannotBeSetByBinding, NameOf(VisiblePredicatesCount)))
        End Sub

        ''' <summary>
        ''' Keeps ActualItems current when the query's final filter is replaced; the handler is
        ''' removed again when the Query property changes.
        ''' </summary>
        Private Sub SubscribeQueryEvents(query As Query)
            AddHandler query.FinalFilterChanged, AddressOf OnQueryFinalFilterChanged
        End Sub
        Private Sub UnsubscribeQueryEvents(query As Query)
            RemoveHandler query.FinalFilterChanged, AddressOf OnQueryFinalFilterChanged
        End Sub
        Private Sub OnQueryFinalFilterChanged(sender As Object, e As EventArgs)
            SetActualItems()
        End Sub
        ''' <summary>
        ''' A new CompositeCollection is built on each call, in the order TopFilter, final filter,
        ''' predicates; the predicates are nested through a CollectionContainer rather than copied
        ''' item by item.
        ''' </summary>
        Private Sub SetActualItems()
            Dim cc As New CompositeCollection
            If Me.TopFilter IsNot Nothing Then cc.Add(Me.TopFilter)
            If Me.Query?.FinalFilter IsNot Nothing Then cc.Add(Me.Query.FinalFilter)
            If Me.MultiPredicate IsNot Nothing Then cc.Add(New CollectionContainer With {.Collection = MultiPredicate.Predicados})
            Me.ActualItems = cc
            CalculateVisiblePredicates()
        End Sub
        Private Sub OnMultipredicateSolicitudActualizar(sender As Object, e As EventArgs)
            CalculateVisiblePredicates()
        End Sub
        ''' <summary>
        ''' Also runs on IsVisibleChanged. The count is queued at Input priority, below Loaded and
        ''' Render, so it runs after the template has generated the boxes for the new items.
        ''' </summary>
        Private Sub CalculateVisiblePredicates() Handles Me.IsVisibleChanged
            Me.Dispatcher.BeginInvoke(Sub() Me.SetValue(VisiblePredicatesCountProperty, Me.PredicateBoxes.Where(Function(rpb) rpb.Visibility = System.Windows.Visibility.Visible).Count), DispatcherPriority.Input)
        End Sub
        ''' <summary>
        ''' Uses the extension helper to collect the PredicateBoxBase elements under this control.
        ''' </summary>
        Private Function PredicateBoxes() As IEnumerable(Of PredicateBoxBase)
            Return ExtensionesDeDependencyObject.VisualTreeChilds(Of PredicateBoxBase)(Me)
        End Function
        ''' <summary>
        ''' The drop is marked handled even when the MultiPredicate refuses it. The
        ''' RibbonPredicateBox above the element under the pointer supplies the target predicate,
        ''' which is Nothing when the drop lands outside any box.
        ''' </summary>
        Protected Overrides Sub OnDrop(e As DragEventArgs)
            e.Handled = True
            If MultiPredicate IsNot Nothing AndAlso MultiPredicate.AllowDrop(e) Then
                Dim rpb As RibbonPredicateBox = Nothing
                If TypeOf e.OriginalSource Is DependencyObject Then rpb = ExtensionesDeDependencyObject.VisualTreeAncestor(Of RibbonPredicateBox)(CType(e.OriginalSource, DependencyObject))
                MultiPredicate.DropItem(rpb?.PredicateBase, e, Sheet)
            End If
        End Sub
        ''' <summary>
        ''' The context menu is rebuilt on every mouse up so it matches the current read-only state;
        ''' a read-only dashboard or a missing MultiPredicate leaves no menu.
        ''' </summary>
        Protected Overrides Sub OnPreviewMouseUp(e As MouseButtonEventArgs)
            MyBase.OnPreviewMouseUp(e)
            If Dashboard Is Nothing OrElse Not Dashboard.IsReadOnly Then
                DevExpress.Xpf.Bars.BarManager.SetDXContextMenu(Me, MultiPredicate?.CreateFirstLevelPopupMenu(ActualIsReadOnly, Sheet))
            Else
                DevExpress.Xpf.Bars.BarManager.SetDXContextMenu(Me, Nothing)
            End If
        End Sub
        ''' <summary>
        ''' Only RibbonPredicateBox children forward the change, each to its own PredicateBase.
        ''' </summary>
        Private Sub OnCatalogLanguageChanged(cat As ICommonCatalog, lang As Languages)
            For Each rpb In PredicateBoxes().OfType(Of RibbonPredicateBox)
                rpb.PredicateBase.OnCatalogLanuageChanged(cat, lang)
            Next
        End Sub
        ''' <summary>
        ''' The catalog event is static, so the handler is added on Loaded and removed on Unloaded
        ''' to keep the event from holding this control after it leaves the tree.
        ''' </summary>
        Private Sub OnLoaded() Handles Me.Loaded
            AddHandler ExtensionesDeCatalogos.CatalogSelectedLanguageChanged, AddressOf OnCatalogLanguageChanged
        End Sub
        Private Sub OnUnloaded() Handles Me.Unloaded
            RemoveHandler ExtensionesDeCatalogos.CatalogSelectedLanguageChanged, AddressOf OnCatalogLanguageChanged
        End Sub
    End Class
    ''' <summary>
    ''' Picks a DataTemplate for each entry of ActualItems.
    ''' </summary>
    Public Class PredicatesContainerItemTemplateSelector
        Inherits DataTemplateSelector
        Public Property PredicateTemplate As DataTemplate
        Public Property FinalFilterTemplate As DataTemplate
        Public Property TopFilterTemplate As DataTemplate
        ''' <summary>
        ''' Tests run in order, so an item matching several types gets the first matching template;
        ''' any other item gets Nothing.
        ''' </summary>
        Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
            If TypeOf item Is PredicateBase Then
                Return PredicateTemplate
            ElseIf TypeOf item Is TopFilter Then
                Return TopFilterTemplate
            ElseIf TypeOf item Is ExpressionFilterable Then
                Return FinalFilterTemplate
            Else
                Return Nothing
            End If
        End Function
    End Class
End Namespace

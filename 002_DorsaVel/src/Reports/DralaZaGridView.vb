' Wraps a DevExpress GridControl, found in the control template as the part named DataGrid, and
' switches its View among table, card and tree-list views. Each view comes from a template
' property or, when that property is empty, from a default view created on first use. ItemsSource
' is rebound onto the grid whenever a view is assigned, and a DataTable or DataView source is also
' kept in _DataTable for key handling and summaries. Grid events drive custom sorting from query
' column orderings, custom total and group summaries, selection tracking, and drag-and-drop of
' business items onto column headers, with adorners and header highlighting as feedback. Copy,
' print, export and zipped layout save and restore all act on the grid's current view.
Option Explicit On
Imports System.ComponentModel
Imports System.IO
Imports Sydadex
Imports ValmeZo
Imports Sydadex.Sql
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.TreeList
Imports DevExpress.Xpf.Printing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media


Namespace Reports
Public Class DralaZaGridView
    Inherits System.Windows.Controls.Control
    Implements IPrintable, ICustomCopy, IPrintableWithCustomExport, IControlConSeleccion

    ''' <summary>
    ''' Runs once, before the type is first used. It loads the resource dictionary and makes the
    ''' entry keyed by this type the default Template for every instance that does not set its own.
    ''' </summary>
    Shared Sub New()
        Dim dictionary As New ResourceDictionary With {.Source = New Uri("pack://application:,,,/DorsaVel;component/EditorConsulta/Controls/DralaZaGridViewTemplate.xaml", UriKind.Absolute)}
        TemplateProperty.OverrideMetadata(GetType(DralaZaGridView), New FrameworkPropertyMetadata(dictionary(GetType(DralaZaGridView))))
    End Sub

#Region "Views"
    ''' <summary>
    ''' The default is Table. Each change reaches AssignCurrentView through OnViewKindChanged, and
    ''' that does nothing until the grid part has been found.
    ''' </summary>
    Public Shared ReadOnly ViewKindProperty As DependencyProperty = DependencyProperty.Register("ViewKind", GetType(DralaZaGridViewKinds), GetType(DralaZaGridView), New FrameworkPropertyMetadata(DralaZaGridViewKinds.Table, AddressOf OnViewKindPropertyChanged))

    Public Property ViewKind() As DralaZaGridViewKinds
        Get
            Return CType(GetValue(ViewKindProperty), DralaZaGridViewKinds)
        End Get
        Set(ByVal value As DralaZaGridViewKinds)
            SetValue(ViewKindProperty, value)
        End Set
    End Property

    Private Shared Sub OnViewKindPropertyChanged(ByVal cdgv As DralaZaGridView, ByVal e As DependencyPropertyChangedEventArgs)
        cdgv.OnViewKindChanged(e)
    End Sub

    ''' <summary>
    ''' Overridable so a derived class can add work on a kind change. An override that skips the
    ''' base call leaves the grid on its old view.
    ''' </summary>
    Protected Overridable Sub OnViewKindChanged(ByVal e As DependencyPropertyChangedEventArgs)
        AssignCurrentView()
    End Sub

    Public Shared ReadOnly ShowBorderProperty As DependencyProperty = DependencyProperty.Register("ShowBorder", GetType(Boolean), GetType(DralaZaGridView), New FrameworkPropertyMetadata(True))

    Public Property ShowBorder() As Boolean
        Get
            Return CBool(GetValue(ShowBorderProperty))
        End Get
        Set(value As Boolean)
            SetValue(ShowBorderProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The grid follows this value through the binding made in SetGridItemsSource. The change
    ''' callback only refreshes _DataTable.
    ''' </summary>
    Public Shared ReadOnly ItemsSourceProperty As DependencyProperty = DependencyProperty.Register("ItemsSource", GetType(Object), GetType(DralaZaGridView), New FrameworkPropertyMetadata(AddressOf ItemsSource_Changed))
    Public Property ItemsSource() As Object
        Get
            Return GetValue(ItemsSourceProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(ItemsSourceProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Only a DataTable, a DataView (through its Table) or Nothing update _DataTable. Any other
    ''' source type leaves the previous table in place for the Enter-key and summary checks that
    ''' read it.
    ''' </summary>
    Private Shared Sub ItemsSource_Changed(ByVal obj As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim cdgv = CType(obj, DralaZaGridView)
        If (e.NewValue Is Nothing) Or TypeOf (e.NewValue) Is DataTable Then
            cdgv._DataTable = CType(e.NewValue, DataTable)
        ElseIf TypeOf (e.NewValue) Is DataView Then
            cdgv._DataTable = CType(e.NewValue, DataView).Table
        End If
    End Sub

    ''' <summary>
    ''' Besides supplying columns, a non-null ColumnsSource switches CustomSort to per-column
    ''' ordering. Summaries and copying cast its items to QueryColumnViewModel, and drops off a
    ''' header add columns to it when it is a query column collection.
    ''' </summary>
    Public Shared ReadOnly ColumnsSourceProperty As DependencyProperty = DependencyProperty.Register("ColumnsSource", GetType(System.Collections.IEnumerable), GetType(DralaZaGridView))
    Public Property ColumnsSource() As System.Collections.IEnumerable
        Get
            Return DirectCast(GetValue(ColumnsSourceProperty), System.Collections.IEnumerable)
        End Get
        Set(ByVal value As System.Collections.IEnumerable)
            SetValue(ColumnsSourceProperty, value)
        End Set
    End Property


    Public Shared ReadOnly ColumnTemplateProperty As DependencyProperty = DependencyProperty.Register("ColumnTemplate", GetType(DataTemplate), GetType(DralaZaGridView))
    Public Property ColumnTemplate() As DataTemplate
        Get
            Return DirectCast(GetValue(ColumnTemplateProperty), DataTemplate)
        End Get
        Set(ByVal value As DataTemplate)
            SetValue(ColumnTemplateProperty, value)
        End Set
    End Property
#Region "Table View"
    Public Shared ReadOnly TableViewTemplateProperty As DependencyProperty = DependencyProperty.Register("TableViewTemplate", GetType(DataTemplate), GetType(DralaZaGridView), New FrameworkPropertyMetadata(AddressOf OnTableViewTemplatePropertyChanged))

    Public Property TableViewTemplate() As DataTemplate
        Get
            Return DirectCast(GetValue(TableViewTemplateProperty), DataTemplate)
        End Get
        Set(ByVal value As DataTemplate)
            SetValue(TableViewTemplateProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' WithEvents, so its RowDoubleClick is re-raised by OnRowDoubleClick.
    ''' </summary>
    Private WithEvents TemplatedTableView As TableViewExtendido


    ''' <summary>
    ''' Each new template is instantiated once with LoadContent and kept, with its DataContext bound
    ''' to this control. Setting Nothing falls back to the default table view. The grid is only
    ''' switched when Table is the active kind, so replacing another kind's template does not change
    ''' what is shown. For example, changing this template while ViewKind is Card only stores the
    ''' view, and it appears when ViewKind later becomes Table.
    ''' </summary>
    Private Shared Sub OnTableViewTemplatePropertyChanged(ByVal cdgv As DralaZaGridView, ByVal e As DependencyPropertyChangedEventArgs)
        If e.NewValue Is Nothing Then
            cdgv.TemplatedTableView = Nothing
        Else
            cdgv.TemplatedTableView = DirectCast(DirectCast(cdgv.TableViewTemplate, FrameworkTemplate).LoadContent(), TableViewExtendido)
            cdgv.SetDataContextBinding(cdgv.TemplatedTableView)
        End If

        If cdgv.ViewKind = DralaZaGridViewKinds.Table Then
            cdgv.AssignCurrentView()
        End If
    End Sub

#End Region

#Region "CardView"
    Public Shared ReadOnly CardViewTemplateProperty As DependencyProperty = DependencyProperty.Register("CardViewTemplate", GetType(DataTemplate), GetType(DralaZaGridView), New FrameworkPropertyMetadata(AddressOf OnCardViewTemplatePropertyChanged))

    Public Property CardViewTemplate() As DataTemplate
        Get
            Return DirectCast(GetValue(CardViewTemplateProperty), DataTemplate)
        End Get
        Set(ByVal value As DataTemplate)
            SetValue(CardViewTemplateProperty, value)
        End Set
    End Property

    Private TemplatedCardView As CardView

    ''' <summary>
    ''' Works like the table template handler, but for Card. TemplatedCardView is not declared
    ''' WithEvents, so no handler in this class receives its events.
    ''' </summary>
    Private Shared Sub OnCardViewTemplatePropertyChanged(ByVal cdgv As DralaZaGridView, ByVal e As DependencyPropertyChangedEventArgs)
        If e.NewValue Is Nothing Then
            cdgv.TemplatedCardView = Nothing
        Else
            cdgv.TemplatedCardView = DirectCast(DirectCast(cdgv.CardViewTemplate, FrameworkTemplate).LoadContent, CardView)
            cdgv.SetDataContextBinding(cdgv.TemplatedCardView)
        End If

        If cdgv.ViewKind = DralaZaGridViewKinds.Card Then
            cdgv.AssignCurrentView()
        End If
    End Sub

#End Region


#Region "Tree view"
    Public Shared ReadOnly HierarchicalViewTemplateProperty As DependencyProperty = DependencyProperty.Register("HierarchicalViewTemplate", GetType(DataTemplate), GetType(DralaZaGridView), New FrameworkPropertyMetadata(AddressOf OnHierarchicalViewTemplatePropertyChanged))


    Public Property HierarchicalViewTemplate() As DataTemplate
        Get
            Return DirectCast(GetValue(HierarchicalViewTemplateProperty), DataTemplate)
        End Get
        Set(ByVal value As DataTemplate)
            SetValue(HierarchicalViewTemplateProperty, value)
        End Set
    End Property

    Private WithEvents TemplatedHierarchicalView As TreeListView

    ''' <summary>
    ''' Works like the table template handler, but for Hierarchical. The tree view's sort,
    ''' unbound-data and double-click events are wired through WithEvents.
    ''' </summary>
    Private Shared Sub OnHierarchicalViewTemplatePropertyChanged(ByVal cdgv As DralaZaGridView, ByVal e As DependencyPropertyChangedEventArgs)
        If e.NewValue Is Nothing Then
            cdgv.TemplatedHierarchicalView = Nothing
        Else
            cdgv.TemplatedHierarchicalView = DirectCast(DirectCast(cdgv.HierarchicalViewTemplate, FrameworkTemplate).LoadContent, TreeListView)
            cdgv.SetDataContextBinding(cdgv.TemplatedHierarchicalView)
        End If

        If cdgv.ViewKind = DralaZaGridViewKinds.Hierarchical Then
            cdgv.AssignCurrentView()
        End If
    End Sub


#End Region

    ''' <summary>
    ''' The templated view wins over the default, and the default is only built the first time this
    ''' falls through to it.
    ''' </summary>
    Private Function CurrentTableView() As TableViewExtendido
        Return If(TemplatedTableView, DefaultTableView)
    End Function

    Private Function CurrentCardView() As CardView
        Return If(TemplatedCardView, DefaultCardView)
    End Function

    Private Function CurrentHierarchicalView() As TreeListView
        Return If(TemplatedHierarchicalView, DefaultHierarchicalView)
    End Function

    ''' <summary>
    ''' Does nothing before OnApplyTemplate has found the grid part. The ItemsSource binding is
    ''' reapplied on every call, before the View is replaced. A ViewKind that matches none of the
    ''' three branches leaves the View as it was.
    ''' </summary>
    Private Sub AssignCurrentView()
        If DataGrid IsNot Nothing Then
            SetGridItemsSource()

            If ViewKind = DralaZaGridViewKinds.Table Then
                DataGrid.View = CurrentTableView()
            ElseIf ViewKind = DralaZaGridViewKinds.Card Then
                DataGrid.View = CurrentCardView()
            ElseIf ViewKind = DralaZaGridViewKinds.Hierarchical Then
                DataGrid.View = CurrentHierarchicalView()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Overridable so a derived class can feed the grid differently. The binding takes this control
    ''' as Source, so later ItemsSource changes reach the grid without calling this again.
    ''' </summary>
    Protected Overridable Sub SetGridItemsSource()
        DataGrid.SetBinding(DataControlBase.ItemsSourceProperty, New Binding("ItemsSource") With {.Source = Me})
    End Sub

#End Region

    ''' <summary>
    ''' Also acts as a selection switch: FilasSeleccionadas returns rows, and selection changes
    ''' clear the column selection flags, only when this is None.
    ''' </summary>
    Public Shared ReadOnly AutoGenerateColumnsProperty As DependencyProperty = DependencyProperty.Register("AutoGenerateColumns", GetType(AutoGenerateColumnsMode), GetType(DralaZaGridView))
    Public Property AutoGenerateColumns() As AutoGenerateColumnsMode
        Get
            Return CType(GetValue(AutoGenerateColumnsProperty), AutoGenerateColumnsMode)
        End Get
        Set(ByVal value As AutoGenerateColumnsMode)
            SetValue(AutoGenerateColumnsProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AllowCellMergeProperty As DependencyProperty = DependencyProperty.Register("AllowCellMerge", GetType(Boolean), GetType(DralaZaGridView))

    Public Property AllowCellMerge() As Boolean
        Get
            Return CBool(GetValue(AllowCellMergeProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(AllowCellMergeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ShowSearchPanelProperty As DependencyProperty = DependencyProperty.Register("ShowSearchPanel", GetType(Boolean), GetType(DralaZaGridView))
    Public Property ShowSearchPanel() As Boolean
        Get
            Return CBool(GetValue(ShowSearchPanelProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(ShowSearchPanelProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Query gates drag and drop, which is allowed when it is Nothing or AllowChanges is true. When
    ''' ColumnsSource is Nothing, it also supplies the dimension used to sort the first column.
    ''' </summary>
    Public Shared ReadOnly QueryProperty As DependencyProperty = DependencyProperty.Register("Query", GetType(Query), GetType(DralaZaGridView))
    Public Property Query As Query
        Get
            Return CType(GetValue(QueryProperty), Query)
        End Get
        Set(ByVal value As Query)
            SetValue(QueryProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Filled by OnDataGridSelectionChanged with the selected cell values, but only while the
    ''' current view is an ITableViewForQueries.
    ''' </summary>
    Public Shared ReadOnly SelectedValuesProperty As DependencyProperty = DependencyProperty.Register("SelectedValues", GetType(IEnumerable(Of Object)), GetType(DralaZaGridView))
    Public Property SelectedValues As IEnumerable(Of Object)
        Get
            Return CType(GetValue(SelectedValuesProperty), IEnumerable(Of Object))
        End Get
        Set(ByVal value As IEnumerable(Of Object))
            SetValue(SelectedValuesProperty, value)
        End Set
    End Property

    Public Event SelectionChanged As GridSelectionChangedEventHandler

    ''' <summary>
    ''' Returns an empty list, never Nothing, when the grid is missing or AutoGenerateColumns is
    ''' anything other than None.
    ''' </summary>
    Public Overridable ReadOnly Property FilasSeleccionadas As IEnumerable(Of DataRow) Implements IControlConSeleccion.FilasSeleccionadas
        Get
            If DataGrid IsNot Nothing AndAlso AutoGenerateColumns = AutoGenerateColumnsMode.None Then
                Return DataGrid.GetSelectedRows()
            End If
            Return New List(Of DataRow)
        End Get
    End Property

    ''' <summary>
    ''' The sequence is passed where an IList is expected. With Option Strict not on, this narrows
    ''' at run time, so the object passed must implement IList or the call throws.
    ''' </summary>
    Public Overridable Sub SetSeleccion(rowViews As IEnumerable(Of DataRowView)) Implements IControlConSeleccion.SetSeleccion
        SetSelectedItems(rowViews)
    End Sub

    ''' <summary>
    ''' Requires the grid part. Unselecting first makes the result exactly the given items. Clearing
    ''' CurrentItem afterwards leaves no row focused as the current one.
    ''' </summary>
    Protected Sub SetSelectedItems(selectedItems As System.Collections.IList)
        DataGrid.UnselectAll()
        For Each item In selectedItems : DataGrid.SelectedItems.Add(item) : Next
        DataGrid.CurrentItem = Nothing
    End Sub

    Public Sub ClearSelection() Implements IControlConSeleccion.ClearSelection
        DataGrid.UnselectAll()
    End Sub

    ''' <summary>
    ''' The nearest visual ancestor that implements IDataGridViewContenedor. Its adorner layer hosts
    ''' the drag indicators, and it receives the drag-over events this control leaves unhandled.
    ''' </summary>
    Private ReadOnly Property PadreContenedor As IDataGridViewContenedor
        Get
            Return ExtensionesDeDependencyObject.VisualTreeAncestor(Of IDataGridViewContenedor)(Me)
        End Get
    End Property

    ''' <summary>
    ''' False when there is no grid, and for any view that does not implement ITableViewForQueries.
    ''' It gates selection tracking and custom export.
    ''' </summary>
    Public ReadOnly Property GridViewEsTableView As Boolean
        Get
            Return TypeOf (CurrentView) Is ITableViewForQueries
        End Get
    End Property

    Public ReadOnly Property CurrentView As DataViewBase
        Get
            Return If(DataGrid Is Nothing, Nothing, DataGrid.View)
        End Get
    End Property

    Private WithEvents _DefaultTableView As TableViewExtendido
    ''' <summary>
    ''' Created on first read and reused afterwards. Its DataContext binding is set once, at
    ''' creation.
    ''' </summary>
    Private ReadOnly Property DefaultTableView() As TableViewExtendido
        Get
            If _DefaultTableView Is Nothing Then
                _DefaultTableView = New TableViewExtendido
                SetDataContextBinding(_DefaultTableView)
            End If
            Return _DefaultTableView
        End Get
    End Property


    Private _DefaultCardView As CardView
    Private ReadOnly Property DefaultCardView As CardView
        Get
            If _DefaultCardView Is Nothing Then
                _DefaultCardView = New CardView
                SetDataContextBinding(_DefaultCardView)
            End If
            Return _DefaultCardView
        End Get
    End Property


    Private WithEvents _DefaultHierarchicalView As TreeListView
    Private ReadOnly Property DefaultHierarchicalView() As TreeListView
        Get
            If _DefaultHierarchicalView Is Nothing Then
                _DefaultHierarchicalView = New TreeListView
                SetDataContextBinding(_DefaultHierarchicalView)
            End If
            Return _DefaultHierarchicalView
        End Get
    End Property

    ''' <summary>
    ''' Holds the last DataTable seen through ItemsSource. It is read by the Enter-key handling and
    ''' by the summary guard.
    ''' </summary>
    Protected WithEvents _DataTable As DataTable

    ''' <summary>
    ''' Set in OnApplyTemplate and Nothing until the template is applied. Most members below require
    ''' it to be set.
    ''' </summary>
    Protected WithEvents DataGrid As GridControl
    ''' <summary>
    ''' One Binding instance is shared by all views. Each view's DataContext follows this control's
    ''' DataContext through it.
    ''' </summary>
    Private ReadOnly DataContextBinding As New Binding("DataContext") With {.Source = Me}

    ''' <summary>
    ''' Applies the template at once, so OnApplyTemplate can locate the grid part during
    ''' construction rather than waiting for the first layout pass.
    ''' </summary>
    Public Sub New()
        Initialize()
    End Sub

    Protected Overridable Sub Initialize()
        ApplyTemplate()
    End Sub

    ''' <summary>
    ''' Looks up the template part named DataGrid as a GridControl, then assigns the view and the
    ''' ItemsSource binding. If the template is applied again, assigning the WithEvents field moves
    ''' its handlers from the old grid to the new one.
    ''' </summary>
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        DataGrid = ExtensionesDeControl.FindTemplateElement(Of GridControl)(Me, "DataGrid")
        AssignCurrentView()
    End Sub

    ''' <summary>
    ''' Tag carries a reference back to this control for any code that holds only the view.
    ''' </summary>
    Private Sub SetDataContextBinding(view As DataViewBase)
        view.SetBinding(FrameworkElement.DataContextProperty, DataContextBinding)
        view.Tag = Me
    End Sub

    ''' <summary>
    ''' Passing e.Result and e.Handled ByRef makes VB copy the values CustomSort sets back into the
    ''' event arguments, which is how the grid learns the comparison.
    ''' </summary>
    Private Sub DataGrid_CustomSort(ByVal sender As Object, ByVal e As CustomColumnSortEventArgs) Handles DataGrid.CustomColumnSort
        CustomSort(e.Column, e.Value1, e.Value2, e.Result, e.Handled)
    End Sub

    ''' <summary>
    ''' Tree-list views raise their own sort event, so the default and templated instances are both
    ''' routed into the same CustomSort.
    ''' </summary>
    Protected Overridable Sub TreeListView_CustomSort(ByVal sender As Object, ByVal e As DevExpress.Xpf.Grid.TreeList.TreeListCustomColumnSortEventArgs) Handles _DefaultHierarchicalView.CustomColumnSort, TemplatedHierarchicalView.CustomColumnSort
        CustomSort(e.Column, e.Value1, e.Value2, e.Result, e.Handled)
    End Sub

    ''' <summary>
    ''' With a ColumnsSource, each column must be an SydadexGridColumn. Without one, only the first
    ''' column is custom-sorted, and only when the query has exactly two dimensions; it then uses
    ''' the second dimension's ordering. Any exception leaves handled unchanged, so the grid falls
    ''' back to its own comparison.
    ''' </summary>
    Private Sub CustomSort(ByVal column As ColumnBase, ByVal value1 As Object, ByVal value2 As Object, ByRef result As Object, ByRef handled As Boolean)
        Try
            If ColumnsSource IsNot Nothing Then
                CompararValores(CType(column, SydadexGridColumn).ColumnaViewModel.Column, value1, value2, result, handled)
            Else
                If column Is DataGrid.Columns.First AndAlso Query IsNot Nothing AndAlso Query.Columns.Dimensiones.Count = 2 Then
                    ' For example, with query dimensions D1 and D2 and no ColumnsSource, the first
                    ' grid column is ordered by D2's custom comparison, if D2 has one.
                    CompararValores(Query.Columns.Dimensiones.ElementAt(1), value1, value2, result, handled)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Leaves result and handled untouched when the column has no custom ordering, so the grid
    ''' keeps its default comparison.
    ''' </summary>
    Private Shared Sub CompararValores(ByVal columna As QueryColumn, ByVal value1 As Object, ByVal value2 As Object, ByRef result As Object, ByRef handled As Boolean)
        If columna.TieneOrdenacionPersonalizada Then
            result = columna.CompararValoresDeOrdenacionPersonalizada(value1, value2)
            handled = True
        End If
    End Sub

    ''' <summary>
    ''' The internal handling runs before the public event, so subscribers already see the updated
    ''' SelectedValues.
    ''' </summary>
    Private Sub DataGridSelectionChanged(sender As Object, e As GridSelectionChangedEventArgs) Handles DataGrid.SelectionChanged
        OnDataGridSelectionChanged(e)
        RaiseEvent SelectionChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Only table views that implement ITableViewForQueries are handled. Each column must implement
    ''' IGridColumnView for the flag reset. SelectedValues is replaced with a new materialised list
    ''' on every change.
    ''' </summary>
    Protected Overridable Sub OnDataGridSelectionChanged(e As GridSelectionChangedEventArgs)
        If GridViewEsTableView Then
            Dim tableView = CType(CurrentView, ITableViewForQueries)

            'En el caso de que el tableview determine que no está en modo de selección de columnas para estadísticas (no va a emitir warning de sólo se puede seleccionar una columna)
            If Not tableView.IsSelectingColumns Then
                If AutoGenerateColumns = AutoGenerateColumnsMode.None Then
                    For Each column In DataGrid.Columns
                        CType(column, IGridColumnView).IsSelected = False
                    Next
                End If
            End If

            SelectedValues = tableView.GetSelectedCellValues.ToList
        End If
    End Sub

    ''' <summary>
    ''' Overridable hook for unbound column data from either tree-list view. It does nothing in this
    ''' class.
    ''' </summary>
    Protected Overridable Sub OnTreeListViewCustomUnboundColumnData(sender As Object, e As TreeListUnboundColumnDataEventArgs) Handles _DefaultHierarchicalView.CustomUnboundColumnData, TemplatedHierarchicalView.CustomUnboundColumnData

    End Sub

    ''' <summary>
    ''' Runs only while changes are allowed. A drop on a column header goes to that header's column
    ''' view model. A drop elsewhere in the grid of a business item that is not a filter is added as
    ''' a new column.
    ''' </summary>
    Private Sub DataGrid_PreviewDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles DataGrid.PreviewDrop
        If Query Is Nothing OrElse Query.AllowChanges Then
            Dim item = DragDropHelper.DraggingObject
            Dim ch = ExtensionesDeDependencyObject.VisualTreeAncestor(Of BaseGridColumnHeader)(CType(e.OriginalSource, DependencyObject))

            Dim column As QueryColumnViewModel = Nothing
            If ch IsNot Nothing Then
                column = ColumnaFromBaseGridColumnHeader(ch)
            End If

            ' A multi-drag released away from a header is not handled here.
            If e.IsMultiDrag Then
                If column IsNot Nothing Then
                    column.TryDropMultipleItems(e.MultiDragValues(Of ICommonBusinessItem))
                    e.Handled = True
                End If
            ElseIf column IsNot Nothing Then
                e.Handled = CBool(column.TryDropItem(item))
            ElseIf TypeOf item Is ICommonBusinessItem AndAlso Not DirectCast(item, ICommonBusinessItem).EsFiltro Then
                Dim columnas As QueryColumnCollection = Nothing
                ' The target collection is either ColumnsSource itself or the Columns of a
                ' view-model collection. With any other ColumnsSource nothing is added and the
                ' event stays unhandled.
                If TypeOf ColumnsSource Is QueryColumnCollection Then
                    columnas = DirectCast(ColumnsSource, QueryColumnCollection)
                ElseIf TypeOf ColumnsSource Is QueryColumnViewModelCollection Then
                    columnas = DirectCast(ColumnsSource, QueryColumnViewModelCollection).Columns
                End If

                If columnas IsNot Nothing Then
                    columnas.AddColumna(item)
                    e.Handled = True
                End If
            End If

            ' Drag feedback is cleared after every drop while changes are allowed, whether or not
            ' the drop was handled.
            Me.RemplazarCurrentAdorner(Nothing, Nothing)
            Me.AcabarOverSobreColumHeader()
        End If
    End Sub

    ''' <summary>
    ''' Chooses the drag feedback. Over a header, a non-filter or multi-dragged business item shows
    ''' an insertion indicator, while filters, ObjetoFiltrado and PredicateBase items light up a
    ''' measure column that is not calculated. Over other columns, ObjetoFiltrado and PredicateBase
    ''' are refused with DragDropEffects.None. For example, a filter business item over a
    ''' non-measure header reaches none of the branches and is left unhandled.
    ''' </summary>
    Private Sub DataGrid_PreviewDragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles DataGrid.PreviewDragOver
        If Query Is Nothing OrElse Query.AllowChanges Then
            Dim item = DragDropHelper.DraggingObject
            Dim ch = ExtensionesDeDependencyObject.VisualTreeAncestor(Of BaseGridColumnHeader)(CType(e.OriginalSource, DependencyObject))

            Dim column As QueryColumnViewModel = Nothing
            If ch IsNot Nothing Then
                column = ColumnaFromBaseGridColumnHeader(ch)
            End If

            If column IsNot Nothing Then
                If TypeOf item Is ICommonBusinessItem Then
                    If Not DirectCast(item, ICommonBusinessItem).EsFiltro OrElse e.IsMultiDrag Then
                        Indicar(e, True)
                        Return
                    ElseIf column.IsMeasureNotCalculated Then
                        Iluminar(e, True)
                        Return
                    End If

                ElseIf TypeOf item Is ObjetoFiltrado Then
                    If column.IsMeasureNotCalculated Then
                        Iluminar(e, True)
                        Return
                    End If
                    e.Effects = DragDropEffects.None
                    e.Handled = True
                    Return

                ElseIf TypeOf item Is PredicateBase Then
                    If column.IsMeasureNotCalculated Then
                        Iluminar(e, True)
                        Return
                    End If
                    e.Effects = DragDropEffects.None
                    e.Handled = True
                    Return
                End If
            ElseIf TypeOf item Is ObjetoFiltrado Then
                Indicar(e, False)
                Return
            ElseIf TypeOf item Is ICommonBusinessItem AndAlso Not DirectCast(item, ICommonBusinessItem).EsFiltro Then
                Indicar(e, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the header's PART_Border, from the source or from its nearest header ancestor, and
    ''' highlights it unless it is already the lit one.
    ''' </summary>
    Private Sub Iluminar(e As DragEventArgs, handled As Boolean)
        Dim header = If(TryCast(e.OriginalSource, BaseGridColumnHeader), ExtensionesDeDependencyObject.VisualTreeAncestor(Of BaseGridColumnHeader)(CType(e.OriginalSource, DependencyObject)))
        Dim b As System.Windows.Controls.Border = Nothing
        If header IsNot Nothing Then
            b = DirectCast(header.Template.FindName("PART_Border", header), System.Windows.Controls.Border)
        End If

        ' When no border is found while a header is lit, b is Nothing and differs from
        ' CurrentHeader, so the lit header is restored and nothing new is lit.
        If b IsNot Me.CurrentHeader Then
            IniciarOverSobreColumHeader(b)
        End If

        e.Handled = handled
    End Sub

    ''' <summary>
    ''' Picks the element to carry the insertion indicator. It uses the column header under the
    ''' pointer, or, inside the grid but off any header, a header dock panel chosen from the dragged
    ''' item. It then swaps the adorner only when that element changes.
    ''' </summary>
    Private Sub Indicar(e As DragEventArgs, handled As Boolean)
        Dim adornedElement As FrameworkElement = TryCast(e.OriginalSource, GridColumnHeader)
        Dim adorner As DevExpress.Xpf.Core.PositionedAdornerContainer = Nothing

        If adornedElement Is Nothing Then
            adornedElement = ExtensionesDeDependencyObject.VisualTreeAncestor(Of GridColumnHeader)(CType(e.OriginalSource, DependencyObject))

            If adornedElement Is Nothing Then
                If ExtensionesDeDependencyObject.VisualTreeAncestor(Of GridControl)(CType(e.OriginalSource, DependencyObject)) IsNot Nothing Then
                    Dim item = Me.GetBussinessItem
                    Dim viewModelColumns As QueryColumnViewModelCollection = TryCast(DataGrid.ColumnsSource, QueryColumnViewModelCollection)
                    Dim firstIndic = viewModelColumns?.Columns?.Indicadores?.FirstOrDefault

                    If (item IsNot Nothing AndAlso Not item.EsIndicador) AndAlso firstIndic IsNot Nothing Then
                        Dim index = viewModelColumns?.Columns.IndexOf(firstIndic)
                        adornedElement = ExtensionesDeDependencyObject.VisualTreeDescendants(Of ColumnHeaderDockPanel)(DataGrid).OrderBy(Function(c) If(TypeOf c.DataContext Is GridColumn, DirectCast(c.DataContext, GridColumn).VisibleIndex, 1000)).ToList.ElementAt(index.Value)
                    Else
                        adornedElement = ExtensionesDeDependencyObject.VisualTreeDescendants(Of ColumnHeaderDockPanel)(DataGrid).LastOrDefault
                    End If
                End If
            End If
        End If

        ' Keeping the existing adorner while the pointer stays on the same element avoids
        ' rebuilding the indicator on every drag-over.
        If CurrentAdornedElement IsNot adornedElement AndAlso adornedElement IsNot Nothing Then
            Dim dragIndicatorPanel As DragIndicatorPanel = CType(CurrentView.ColumnHeaderDragIndicatorTemplate.LoadContent(), DragIndicatorPanel)

            ' For example, a header that is 22 units tall gives an indicator panel 48 units tall.
            dragIndicatorPanel.Height = 26 + adornedElement.ActualHeight

            adorner = New PositionedAdornerContainer(adornedElement, dragIndicatorPanel)
            System.Windows.Documents.AdornerLayer.GetAdornerLayer(PadreContenedor).Add(adorner)
            RemplazarCurrentAdorner(adornedElement, adorner)
        ElseIf adornedElement Is Nothing Then
            RemplazarCurrentAdorner(adornedElement, adorner)
        End If
        e.Handled = handled
    End Sub

    ''' <summary>
    ''' Unwraps an ObjetoFiltrado to its Objeto. Any other dragged object gives Nothing.
    ''' </summary>
    Private Function GetBussinessItem() As ICommonBusinessItem
        Dim item = DragDropHelper.DraggingObject

        If TypeOf item Is ICommonBusinessItem Then
            Return DirectCast(item, ICommonBusinessItem)
        ElseIf TypeOf item Is ObjetoFiltrado Then
            Return DirectCast(item, ObjetoFiltrado).Objeto
        End If

        Return Nothing
    End Function

    Private CurrentAdorner As System.Windows.Documents.Adorner
    Private CurrentAdornedElement As FrameworkElement

    ''' <summary>
    ''' Removes the current adorner from the container's layer only when both an adorner and an
    ''' element are recorded, then records the new pair. Passing Nothing twice clears the feedback.
    ''' </summary>
    Private Sub RemplazarCurrentAdorner(e As FrameworkElement, a As System.Windows.Documents.Adorner)
        If CurrentAdorner IsNot Nothing AndAlso CurrentAdornedElement IsNot Nothing Then
            System.Windows.Documents.AdornerLayer.GetAdornerLayer(PadreContenedor).Remove(CurrentAdorner)
        End If

        CurrentAdorner = a
        CurrentAdornedElement = e
    End Sub

    ''' <summary>
    ''' Hooks every element already in the grid's visual tree, so drag events are captured before
    ''' inner grid elements can act on them. Elements created after this point are not hooked.
    ''' </summary>
    Private Sub DataGrid_DragEnter() Handles DataGrid.PreviewDragEnter
        If Query Is Nothing OrElse Query.AllowChanges Then
            For Each v In ExtensionesDeDependencyObject.VisualTreeDescendants(Of FrameworkElement)(DataGrid)
                AddHandler v.PreviewDragEnter, AddressOf CancelEvent
                AddHandler v.PreviewDragOver, AddressOf CancelEvent
            Next
        End If
    End Sub

    ''' <summary>
    ''' The test compares owner types rather than the events themselves, so any routed event whose
    ''' owner type matches PreviewDragOver's takes this path. Whatever the evaluation decides, the
    ''' event is then marked handled so it tunnels no further.
    ''' </summary>
    Private Sub CancelEvent(sender As Object, e As RoutedEventArgs)
        If e.RoutedEvent.OwnerType Is UIElement.PreviewDragOverEvent.OwnerType Then
            DataGrid_PreviewDragOver(sender, CType(e, DragEventArgs))

            If e.Handled = False Then
                PadreContenedor.Grid_PreviewDragOverUnHandled(sender, CType(e, DragEventArgs))
            End If
        End If

        e.Handled = True
    End Sub

    ''' <summary>
    ''' Both this handler and AcabarOverSobreColumHeader handle DragLeave. Together they clear the
    ''' adorner, the header highlight and the per-element hooks.
    ''' </summary>
    Private Sub DataGrid_DragLeave() Handles DataGrid.DragLeave
        RemplazarCurrentAdorner(Nothing, Nothing)

        For Each v In ExtensionesDeDependencyObject.VisualTreeDescendants(Of FrameworkElement)(DataGrid)
            RemoveHandler v.PreviewDragEnter, AddressOf CancelEvent
            RemoveHandler v.PreviewDragOver, AddressOf CancelEvent
        Next

    End Sub

    Public Shared Function ColumnaFromBaseGridColumnHeader(ch As BaseGridColumnHeader) As QueryColumnViewModel
        ' The header's DataContext must be an SydadexGridColumn, or the cast throws.
        Dim item = DirectCast(ch.DataContext, SydadexGridColumn)
        Return item.ColumnaViewModel
    End Function

    ''' <summary>
    ''' The lit border's own background, saved so it can be put back when the highlight ends.
    ''' </summary>
    Private PreviousBorderBackground As System.Windows.Media.Brush
    Private CurrentHeader As System.Windows.Controls.Border

    ''' <summary>
    ''' Restores any previously lit header first, so at most one header is light blue at a time.
    ''' </summary>
    Private Sub IniciarOverSobreColumHeader(ByVal b As System.Windows.Controls.Border)
        AcabarOverSobreColumHeader()

        If b IsNot Nothing Then
            PreviousBorderBackground = b.Background
            CurrentHeader = b
            b.Background = Brushes.LightBlue
        End If
    End Sub

    Private Sub AcabarOverSobreColumHeader() Handles DataGrid.DragLeave
        If CurrentHeader IsNot Nothing Then
            CurrentHeader.Background = PreviousBorderBackground
            CurrentHeader = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Enter while editing in a table with exactly one row commits the edit and clears CurrentItem,
    ''' then returns before the base handling. isEditing is Nothing when there is no view, and
    ''' AndAlso then treats it as false.
    ''' </summary>
    Protected Overrides Sub OnPreviewKeyDown(e As System.Windows.Input.KeyEventArgs)
        Dim isEditing = DataGrid.View?.IsEditing
        Dim isEnterWhileEditing = If(e.Key = System.Windows.Input.Key.Enter, isEditing, False)

        If isEnterWhileEditing AndAlso _DataTable IsNot Nothing AndAlso _DataTable.Rows.Count = 1 Then
            DataGrid.View.CommitEditing()
            DataGrid.CurrentItem = Nothing
            Return
        End If

        MyBase.OnPreviewKeyDown(e)
    End Sub

    Public Event FilterChanged As RoutedEventHandler

    ''' <summary>
    ''' Re-raised with the original sender, so subscribers see the grid rather than this control.
    ''' </summary>
    Private Sub OnFilterChanged(sender As Object, e As RoutedEventArgs) Handles DataGrid.FilterChanged
        RaiseEvent FilterChanged(sender, e)
    End Sub

    Public Event RowDoubleClick As RowDoubleClickEventHandler

    ''' <summary>
    ''' The sender is whichever view raised the click, default or templated.
    ''' </summary>
    Private Sub OnRowDoubleClick(sender As Object, e As RowDoubleClickEventArgs) Handles _DefaultTableView.RowDoubleClick, _DefaultHierarchicalView.RowDoubleClick, TemplatedHierarchicalView.RowDoubleClick, TemplatedTableView.RowDoubleClick
        RaiseEvent RowDoubleClick(sender, e)
    End Sub

    ''' <summary>
    ''' Every filter the grid substitutes is rewritten by GridSearchPatcher.Patch before use.
    ''' </summary>
    Private Sub OnSubstituteFilter(sender As Object, e As DevExpress.Data.SubstituteFilterEventArgs) Handles DataGrid.SubstituteFilter
        e.Filter = GridSearchPatcher.Patch(e.Filter)
    End Sub

    ''' <summary>
    ''' Runs only when the grid is bound to this control's ItemsSource and _DataTable has columns.
    ''' Summaries are matched to columns by comparing AliasInterno with the summary's FieldName. A
    ''' total summary sets TotalValueReady at Start, so no per-row step is needed, and evaluates all
    ''' filtered and sorted rows at Finalize. A group summary collects rows per column between Start
    ''' and Finalize.
    ''' </summary>
    Private Sub OnGridSummary(sender As Object, e As DevExpress.Data.CustomSummaryEventArgs) Handles DataGrid.CustomSummary
        Dim someColumnName = _DataTable?.Columns?.IsNotNullOrEmpty

        If (ItemsSource Is DataGrid?.ItemsSource) AndAlso someColumnName Then
            If e.IsTotalSummary Then
                If e.SummaryProcess = DevExpress.Data.CustomSummaryProcess.Start Then
                    e.TotalValueReady = True

                ElseIf e.SummaryProcess = DevExpress.Data.CustomSummaryProcess.Finalize Then
                    Dim item = DirectCast(e.Item, GridSummaryItem)
                    Dim columnVM = Me.ColumnsSource.EmptyIfNull.Cast(Of Object).Select(Function(c) CType(c, QueryColumnViewModel)).FirstOrDefault(Function(c) c.AliasInterno = item.FieldName)

                    If columnVM IsNot Nothing Then
                        e.TotalValue = columnVM.Column.EvaluateTotal(CurrentRows)
                    End If
                End If

            ElseIf e.IsGroupSummary Then
                Dim item = DirectCast(e.Item, GridSummaryItem)
                Dim columnVM = Me.ColumnsSource.EmptyIfNull.Cast(Of Object).Select(Function(c) CType(c, QueryColumnViewModel)).FirstOrDefault(Function(c) c.AliasInterno = item.FieldName)

                If columnVM IsNot Nothing Then
                    If e.SummaryProcess = DevExpress.Data.CustomSummaryProcess.Start Then
                        ' For example, a group of three rows runs Start (empty list), then
                        ' Calculate three times (three rows), then Finalize, which evaluates those
                        ' three rows and removes the entry.
                        GroupSummaryRows(columnVM) = New List(Of DataRow)

                    ElseIf e.SummaryProcess = DevExpress.Data.CustomSummaryProcess.Calculate Then
                        Dim rowView = DirectCast(e.Row, DataRowView)
                        GroupSummaryRows(columnVM).Add(rowView.Row)

                    ElseIf e.SummaryProcess = DevExpress.Data.CustomSummaryProcess.Finalize Then
                        e.TotalValueReady = True
                        e.TotalValue = columnVM.Column.EvaluateTotal(GroupSummaryRows(columnVM))
                        GroupSummaryRows.Remove(columnVM)
                    End If
                End If
            End If

            ' An undefined result is shown as an empty string rather than left as Undefined.
            If e.TotalValue Is DevExpress.Xpf.Core.Undefined.Value Then
                e.TotalValue = String.Empty
            End If
        End If

    End Sub

    ''' <summary>
    ''' Holds the rows of the group being summarised for each column. Entries live only from Start
    ''' to Finalize.
    ''' </summary>
    Private ReadOnly GroupSummaryRows As New Dictionary(Of QueryColumnViewModel, List(Of DataRow))

    ''' <summary>
    ''' Nothing when there is no grid or its data controller is not a BaseGridController. Otherwise
    ''' the rows are in the grid's current filter and sort order.
    ''' </summary>
    Private Function GetCurrentRows() As System.Collections.IList
        Return TryCast(DataGrid?.DataController, DevExpress.Data.BaseGridController)?.GetAllFilteredAndSortedRows
    End Function

    Public Function CurrentRowsCount() As Integer
        Dim list = GetCurrentRows()
        Return If(list Is Nothing, 0, list.Count)
    End Function

    ''' <summary>
    ''' Each row must be a DataRowView. A missing list gives an empty result.
    ''' </summary>
    Public Function CurrentRows() As List(Of DataRow)
        Return GetCurrentRows().EmptyIfNull.Cast(Of Object).Select(Function(rowView) DirectCast(rowView, DataRowView)).Select(Function(rowView) rowView.Row).ToList
    End Function

#Region "Copiar"
    ''' <summary>
    ''' Tree-list views are copied as text, HTML or image from their own exports. Any other view
    ''' copies a table built from the column models and the current rows, which requires
    ''' ColumnsSource to be non-null and hold QueryColumnViewModel items.
    ''' </summary>
    Public Sub Copiar(obj As DataObject, copyType As CopyTypes) Implements ICustomCopy.Copiar
        If ViewKind = DralaZaGridViewKinds.Hierarchical Then
            If copyType = CopyTypes.Text Or copyType = CopyTypes.All Then
                Using s As New MemoryStream
                    DataGrid.View.ExportToText(s)
                    obj.SetText(s.ReadString)
                End Using
            End If

            If copyType = CopyTypes.Html Or copyType = CopyTypes.All Then
                Dim docHtml = Me.GetHtmlForExport
                Dim style = docHtml.DescendantsNamed("style").FirstOrDefault
                Dim innerHtml = docHtml.DescendantsNamed("table").FirstOrDefault

                ' Only the first style element and the first table are taken, then wrapped in the
                ' clipboard HTML format. With All, GetHtmlForExport runs again for the image, so
                ' the view is exported twice.
                obj.SetText(innerHtml.ToString.ToHtmlClipboardFormat(style?.ToString), TextDataFormat.Html)
            End If

            If copyType = CopyTypes.Image Or copyType = CopyTypes.All Then
                Dim docHtml = Me.GetHtmlForExport
                Dim image = docHtml.Root.HtmlToImage?.ToBitmapImage

                If image IsNot Nothing Then
                    obj.SetImage(image)
                End If

            End If
        Else
            obj.SetTable(ColumnsSource.Cast(Of Object).Select(Function(col) CType(col, QueryColumnViewModel)).Select(Function(col) col.Model), CurrentRows, copyType)
        End If
    End Sub

    ''' <summary>
    ''' Exports the current view as HTML into memory and returns it parsed as an XDocument.
    ''' </summary>
    Private Function GetHtmlForExport() As XDocument
        Dim opts As New DevExpress.XtraPrinting.HtmlExportOptions(CStr(0))
        Using s As New MemoryStream
            DataGrid.View.ExportToHtml(s, opts)
            ' The margin attributes have unquoted values, which XML parsing rejects, so that run
            ' is removed and entities are decoded before parsing. The escapes of & and < in cell
            ' text are kept escaped, or the decoded text would break the markup.
            Return XDocument.Parse(HtmlDecode(s.ReadString.Replace("leftMargin=10 topMargin=10 rightMargin=10 bottomMargin=10", String.Empty).Replace("&amp;", "&amp;amp;").Replace("&lt;", "&amp;lt;")))
        End Using
    End Function
#End Region

    ''' <summary>
    ''' Card views are printed through a SimpleLink with one detail per card in the root rows
    ''' container, and CreateDetail supplies each card's item as data. Other views are printed
    ''' through the view as an IPrintableControl.
    ''' </summary>
    Public Function PrintableLink() As DevExpress.Xpf.Printing.LinkBase Implements IPrintable.PrintableLink
        If ViewKind = DralaZaGridViewKinds.Card Then
            Dim sl = New SimpleLink()
            Dim cardFac As FrameworkElementFactory = New FrameworkElementFactory(GetType(StackPanel))
            cardFac.SetValue(FrameworkElement.WidthProperty, 200.0)
            cardFac.SetValue(FrameworkElement.HeightProperty, 200.0)
            cardFac.SetValue(Panel.BackgroundProperty, Brushes.Red)
            Dim cardPrintTemplate = New DataTemplate() With {.VisualTree = cardFac}
            Resources("cardPrintTemplate") = cardPrintTemplate
            sl.DetailTemplate = cardPrintTemplate
            sl.DetailCount = CType(DataGrid.View, CardView).MasterRootRowsContainer.Items.Count
            AddHandler sl.CreateDetail, Sub(sender As Object, e As CreateAreaEventArgs)
                                            e.Data = CType(DataGrid.View, CardView).MasterRootRowsContainer.Items(e.DetailIndex)
                                        End Sub
            Return sl
        Else
            Return New PrintableControlLink(DirectCast(DataGrid.View, DevExpress.Xpf.Printing.IPrintableControl))
        End If
    End Function

#Region "Export"
    ''' <summary>
    ''' The export types handled by CustomExport instead of the default printing export.
    ''' </summary>
    Private Shared ReadOnly _DataAwareAvalibleExtensions As IEnumerable(Of ExportTypes) = {ExportTypes.Excel, ExportTypes.CSV}

    ''' <summary>
    ''' True only for table views implementing ITableViewForQueries and for Excel or CSV.
    ''' </summary>
    Public Function IsCustomPrintableForType(exportType As ExportTypes) As Boolean Implements IPrintableWithCustomExport.IsCustomPrintableForType
        Return GridViewEsTableView AndAlso _DataAwareAvalibleExtensions.Contains(exportType)
    End Function

    Public Sub CustomExport(exportType As ExportTypes, file As System.IO.FileInfo) Implements IPrintableWithCustomExport.CustomExport
        If ViewKind = DralaZaGridViewKinds.Card Then
            BoxWarning(ValmeZo.Language.Literals.ThisPanelCannotBeExportedInCardsMode)
        Else
            If exportType = ExportTypes.CSV Then
                Me.DataGrid.View.ExportToCsv(file.FullName)
            Else
                ' Any type other than CSV is written as XLSX. Value mode exports cell values
                ' rather than display text, merging follows AllowCellMerge, and horizontal and
                ' vertical lines are turned off.
                Dim options As DevExpress.Export.IDataAwareExportOptions = New DevExpress.XtraPrinting.XlsxExportOptionsEx(DevExpress.XtraPrinting.TextExportMode.Value) With {.AllowCellMerge = If(Me.AllowCellMerge, DevExpress.Utils.DefaultBoolean.True, DevExpress.Utils.DefaultBoolean.False)}
                options.AllowHorzLines = DevExpress.Utils.DefaultBoolean.False
                options.AllowVertLines = DevExpress.Utils.DefaultBoolean.False
                Me.DataGrid.View.ExportToXlsx(file.FullName, CType(options, DevExpress.XtraPrinting.XlsxExportOptions))
            End If
        End If
    End Sub
#End Region

#Region "Layout"
    ''' <summary>
    ''' Refuses to save when a table view has an icon-set format whose IconSetType is -1, and names
    ''' that field in the exception. It then prunes summaries before saving the layout and returns
    ''' it zipped as a string.
    ''' </summary>
    Public Function CurrentLayout() As String
        Dim s As New MemoryStream()

        If TypeOf (CurrentView) Is ITableView Then
            For Each cd In CurrentView.Cast(Of ITableView).FormatConditions
                If TypeOf (cd) Is IconSetFormatCondition Then
                    Dim iconFormat = cd.Cast(Of IconSetFormatCondition).Format.IconSetType
                    If iconFormat = -1 Then
                        Throw New SydadexException(String.Format(ValmeZo.Language.Literals.CurrentlyItIsNotPossibleToModifyDefaultIconsOfConditionalFormatsThisConditionalFormatMustBeDeletedIntColumnParameterBetweenParenthesesInOrderToSaveThisDocument, cd.FieldName))
                    End If
                End If
            Next
        End If

        ' This changes the live grid as well as the saved layout.
        RemoveUnnusedSummaries()

        DataGrid.SaveLayoutToStream(s)
        Return s.Zip()
    End Function

    Private Sub RemoveUnnusedSummaries()
        ' Copied to a list first, so removing summaries does not alter the collection being
        ' enumerated.
        Dim summaries = DataGrid.TotalSummary.ToList
        For Each summary In summaries
            If summary.FieldName.IsNotNullOrEmpty Then
                ' Summaries with an empty FieldName are kept. Others are removed when hidden or
                ' when no column has that field name.
                If Not summary.Visible OrElse DataGrid.Columns.GetColumnByFieldName(summary.FieldName) Is Nothing Then
                    DataGrid.TotalSummary.Remove(summary)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Queued on the dispatcher at Render priority, so it runs after the call returns and after
    ''' pending higher-priority work. A null or empty string restores nothing.
    ''' </summary>
    Public Sub RestoreLayout(zipedLayout As String)
        Dispatcher.BeginInvoke(Sub()
                                   If zipedLayout.NotIsNullOrEmpty Then
                                       Dim layout = zipedLayout.UnZipToStream
                                       ' Rewinds the stream so the grid reads the layout from its
                                       ' start.
                                       layout.Position = 0
                                       DataGrid.RestoreLayoutFromStream(layout)
                                       EnsureSortExists()
                                   End If
                               End Sub, System.Windows.Threading.DispatcherPriority.Render)
    End Sub

    ''' <summary>
    ''' After a restore with no sort, the first column's field becomes the sort. A grid without
    ''' columns is left unsorted.
    ''' </summary>
    Protected Sub EnsureSortExists()
        If DataGrid.SortInfo.Count = 0 AndAlso DataGrid.Columns.Count > 0 Then
            DataGrid.SortInfo.Add(New GridSortInfo(DataGrid.Columns.First.FieldName))
        End If
    End Sub

#End Region
End Class
End Namespace

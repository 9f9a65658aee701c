' Stand-in for DevExpress.Xpf.Grid (DevExpress WPF Data Grid and TreeList): a plain data model over ItemsSource (rows by handle, columns, summaries, selection, layout), no rendering engine.
Imports System.Collections.Specialized
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup
Imports System.Xml.Linq
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core.Native
Imports DevExpress.Data

Namespace DevExpress.Xpf.Grid

  Public Enum MultiSelectMode
    None
    Row
    Cell
  End Enum
  Public Enum AutoGenerateColumnsMode
    None
    AddNew
    RemoveOld
  End Enum
  Public Enum HeaderPresenterType
    Headers
    GroupPanel
    ColumnChooser
  End Enum
  Public Enum MergeGroupPosition
    None
    Left
    Right
  End Enum
  Public Enum GridMenuType
    Column
    RowCell
    GroupPanel
    TotalSummary
    FixedTotalSummary
    Band
  End Enum
  Public Enum ClipboardCopyMode
    [Default]
    None
    ExcludeHeader
  End Enum
  Public Enum ClipboardMode
    PlainText
    Formatted
  End Enum
  Public Enum ColumnFilterPopupMode
    [Default]
    List
    Excel
  End Enum

  ''' <summary>Commands of a view: show or hide the search panel.</summary>
  Public Class DataViewCommands
    Public Sub New(view As DataViewBase)
      ShowSearchPanel = New DevExpress.Mvvm.DelegateCommand(Of Object)(Sub(o) view.ShowSearchPanelMode = ShowSearchPanelMode.Always)
      HideSearchPanel = New DevExpress.Mvvm.DelegateCommand(Of Object)(Sub(o)
                                                                          view.ShowSearchPanelMode = ShowSearchPanelMode.Never
                                                                          view.SearchString = Nothing
                                                                        End Sub)
    End Sub
    Public ReadOnly Property ShowSearchPanel As ICommand
    Public ReadOnly Property HideSearchPanel As ICommand
  End Class

  Public Enum ShowSearchPanelMode
    [Default]
    Always
    Never
  End Enum
  Public Enum FixedStyle
    None
    Left
    Right
  End Enum

  ''' <summary>A column of a grid or tree list.</summary>
  Public Class ColumnBase
    Inherits FrameworkContentElement
    Public Shared ReadOnly HeaderProperty As DependencyProperty = Reg("Header", GetType(Object), GetType(ColumnBase))
    Public Shared ReadOnly FieldNameProperty As DependencyProperty = Reg("FieldName", GetType(String), GetType(ColumnBase))
    Public Shared ReadOnly WidthProperty As DependencyProperty = Reg("Width", GetType(GridColumnWidth), GetType(ColumnBase), New GridColumnWidth(Double.NaN))
    Public Shared ReadOnly VisibleProperty As DependencyProperty = Reg("Visible", GetType(Boolean), GetType(ColumnBase), True)
    Public Shared ReadOnly VisibleIndexProperty As DependencyProperty = Reg("VisibleIndex", GetType(Integer), GetType(ColumnBase), -1)
    Public Shared ReadOnly AllowEditingProperty As DependencyProperty = Reg("AllowEditing", GetType(DevExpress.Utils.DefaultBoolean), GetType(ColumnBase), DevExpress.Utils.DefaultBoolean.Default)
    Public Shared ReadOnly ReadOnlyProperty As DependencyProperty = Reg("ReadOnly", GetType(Boolean), GetType(ColumnBase))
    Public Shared ReadOnly SortOrderProperty As DependencyProperty = Reg("SortOrder", GetType(ColumnSortOrder), GetType(ColumnBase))
    Public Shared ReadOnly SortIndexProperty As DependencyProperty = Reg("SortIndex", GetType(Integer), GetType(ColumnBase), -1)
    Public Shared ReadOnly HeaderToolTipProperty As DependencyProperty = Reg("HeaderToolTip", GetType(Object), GetType(ColumnBase))
    Public Shared ReadOnly EditSettingsProperty As DependencyProperty = Reg("EditSettings", GetType(Editors.Settings.BaseEditSettings), GetType(ColumnBase))
    Public Shared ReadOnly CellTemplateProperty As DependencyProperty = Reg("CellTemplate", GetType(DataTemplate), GetType(ColumnBase))
    Public Shared ReadOnly FixedProperty As DependencyProperty = Reg("Fixed", GetType(FixedStyle), GetType(ColumnBase))
    Public Shared ReadOnly AllowSortingProperty As DependencyProperty = Reg("AllowSorting", GetType(DevExpress.Utils.DefaultBoolean), GetType(ColumnBase), DevExpress.Utils.DefaultBoolean.Default)

    Public Property Header As Object
      Get
        Return GetValue(HeaderProperty)
      End Get
      Set(value As Object)
        SetValue(HeaderProperty, value)
      End Set
    End Property
    Public Property FieldName As String
      Get
        Return GetValue(FieldNameProperty)
      End Get
      Set(value As String)
        SetValue(FieldNameProperty, value)
      End Set
    End Property
    Public Property Width As GridColumnWidth
      Get
        Return GetValue(WidthProperty)
      End Get
      Set(value As GridColumnWidth)
        SetValue(WidthProperty, value)
      End Set
    End Property
    Public Property Visible As Boolean
      Get
        Return GetValue(VisibleProperty)
      End Get
      Set(value As Boolean)
        SetValue(VisibleProperty, value)
      End Set
    End Property
    Public Property VisibleIndex As Integer
      Get
        Return GetValue(VisibleIndexProperty)
      End Get
      Set(value As Integer)
        SetValue(VisibleIndexProperty, value)
      End Set
    End Property
    Public Property AllowEditing As DevExpress.Utils.DefaultBoolean
      Get
        Return GetValue(AllowEditingProperty)
      End Get
      Set(value As DevExpress.Utils.DefaultBoolean)
        SetValue(AllowEditingProperty, value)
      End Set
    End Property
    Public Property [ReadOnly] As Boolean
      Get
        Return GetValue(ReadOnlyProperty)
      End Get
      Set(value As Boolean)
        SetValue(ReadOnlyProperty, value)
      End Set
    End Property
    Public Property SortOrder As ColumnSortOrder
      Get
        Return GetValue(SortOrderProperty)
      End Get
      Set(value As ColumnSortOrder)
        SetValue(SortOrderProperty, value)
      End Set
    End Property
    Public Property SortIndex As Integer
      Get
        Return GetValue(SortIndexProperty)
      End Get
      Set(value As Integer)
        SetValue(SortIndexProperty, value)
      End Set
    End Property
    Public Property HeaderToolTip As Object
      Get
        Return GetValue(HeaderToolTipProperty)
      End Get
      Set(value As Object)
        SetValue(HeaderToolTipProperty, value)
      End Set
    End Property
    Public Property EditSettings As Editors.Settings.BaseEditSettings
      Get
        Return GetValue(EditSettingsProperty)
      End Get
      Set(value As Editors.Settings.BaseEditSettings)
        SetValue(EditSettingsProperty, value)
      End Set
    End Property
    ''' <summary>
    ''' When EditSettings is unset, this stub returns Nothing. DevExpress supplies default editor
    ''' settings for the column instead.
    ''' </summary>
    Public ReadOnly Property ActualEditSettings As Editors.Settings.BaseEditSettings
      Get
        Return EditSettings
      End Get
    End Property
    Public Property CellTemplate As DataTemplate
      Get
        Return GetValue(CellTemplateProperty)
      End Get
      Set(value As DataTemplate)
        SetValue(CellTemplateProperty, value)
      End Set
    End Property
    Public Property Fixed As FixedStyle
      Get
        Return GetValue(FixedProperty)
      End Get
      Set(value As FixedStyle)
        SetValue(FixedProperty, value)
      End Set
    End Property
    Public Property AllowSorting As DevExpress.Utils.DefaultBoolean
      Get
        Return GetValue(AllowSortingProperty)
      End Get
      Set(value As DevExpress.Utils.DefaultBoolean)
        SetValue(AllowSortingProperty, value)
      End Set
    End Property

    ''' <summary>The caption shown: the header, or the field name when there is none.</summary>
    Public ReadOnly Property HeaderCaption As Object
      Get
        Return If(Header, FieldName)
      End Get
    End Property
    Public ReadOnly Property IsSorted As Boolean
      Get
        Return SortOrder <> ColumnSortOrder.None
      End Get
    End Property
    ''' <summary>
    ''' In this stub, ActualVisibleIndex just echoes VisibleIndex, including a -1 that was never
    ''' changed. DevExpress gives the position at which the grid actually shows the column.
    ''' </summary>
    Public ReadOnly Property ActualVisibleIndex As Integer
      Get
        Return VisibleIndex
      End Get
    End Property
    ''' <summary>The grid or tree list that holds this column.</summary>
    Public Property OwnerControl As DataControlBase
    Public ReadOnly Property View As DataViewBase
      Get
        Return OwnerControl?.View
      End Get
    End Property
    ''' <summary>The type of the field's values (from the DataTable column or the row property).</summary>
    Public ReadOnly Property FieldType As Type
      Get
        Dim dc = OwnerControl
        If dc Is Nothing OrElse String.IsNullOrEmpty(FieldName) Then Return GetType(Object)
        Return dc.GetFieldType(FieldName)
      End Get
    End Property
    Public Property DisplayMemberBinding As BindingBase
    Public Property Binding As BindingBase
    Public Property ShowInColumnChooser As Boolean = True
  End Class

  ''' <summary>Column width: a number of pixels or Star.</summary>
  <TypeConverter(GetType(GridColumnWidthConverter))>
  Public Structure GridColumnWidth
    Public Sub New(value As Double)
      Me.Value = value
    End Sub
    Public ReadOnly Property Value As Double
    Public Shared Widening Operator CType(value As Double) As GridColumnWidth
      Return New GridColumnWidth(value)
    End Operator
    Public Shared Widening Operator CType(value As GridColumnWidth) As Double
      Return value.Value
    End Operator
    Public Overrides Function ToString() As String
      Return Value.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
  End Structure
  Public Class GridColumnWidthConverter
    Inherits TypeConverter
    Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
      Return sourceType Is GetType(String) OrElse sourceType Is GetType(Double)
    End Function
    Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object) As Object
      If TypeOf value Is Double Then Return New GridColumnWidth(CDbl(value))
      Dim s = CStr(value).Trim()
      If s = "*" OrElse s.Equals("Auto", StringComparison.OrdinalIgnoreCase) Then Return New GridColumnWidth(Double.NaN)
      ' This stub keeps only a number. "*" and "Auto" both become NaN, and "2*" becomes 2 pixels.
      ' DevExpress keeps star widths as their own unit, proportional to the other star columns.
      Return New GridColumnWidth(Double.Parse(s.TrimEnd("*"c), Globalization.CultureInfo.InvariantCulture))
    End Function
  End Class

  Public Class GridColumnBase
    Inherits ColumnBase
    Public Shared ReadOnly GroupIndexProperty As DependencyProperty = Reg("GroupIndex", GetType(Integer), GetType(GridColumnBase), -1)
    Public Property GroupIndex As Integer
      Get
        Return GetValue(GroupIndexProperty)
      End Get
      Set(value As Integer)
        SetValue(GroupIndexProperty, value)
      End Set
    End Property
  End Class

  Public Class GridColumn
    Inherits GridColumnBase
  End Class

  Public Class TreeListColumn
    Inherits ColumnBase
  End Class

  Public Class GridColumnCollection
    Inherits ObservableCollection(Of GridColumn)
    Public Function GetColumnByFieldName(fieldName As String) As GridColumn
      Return Me.FirstOrDefault(Function(c) String.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase))
    End Function
    Default Public Overloads ReadOnly Property Item(fieldName As String) As GridColumn
      Get
        Return GetColumnByFieldName(fieldName)
      End Get
    End Property
  End Class

  Public Class TreeListColumnCollection
    Inherits ObservableCollection(Of TreeListColumn)
    Default Public Overloads ReadOnly Property Item(fieldName As String) As TreeListColumn
      Get
        Return Me.FirstOrDefault(Function(c) String.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase))
      End Get
    End Property
  End Class

  ''' <summary>A summary (total or group) of a field.</summary>
  Public Class GridSummaryItem
    Inherits FrameworkContentElement
    Public Shared ReadOnly FieldNameProperty As DependencyProperty = Reg("FieldName", GetType(String), GetType(GridSummaryItem))
    Public Shared ReadOnly SummaryTypeProperty As DependencyProperty = Reg("SummaryType", GetType(SummaryItemType), GetType(GridSummaryItem))
    Public Shared ReadOnly DisplayFormatProperty As DependencyProperty = Reg("DisplayFormat", GetType(String), GetType(GridSummaryItem))
    Public Property FieldName As String
      Get
        Return GetValue(FieldNameProperty)
      End Get
      Set(value As String)
        SetValue(FieldNameProperty, value)
      End Set
    End Property
    Public Property SummaryType As SummaryItemType
      Get
        Return GetValue(SummaryTypeProperty)
      End Get
      Set(value As SummaryItemType)
        SetValue(SummaryTypeProperty, value)
      End Set
    End Property
    Public Property DisplayFormat As String
      Get
        Return GetValue(DisplayFormatProperty)
      End Get
      Set(value As String)
        SetValue(DisplayFormatProperty, value)
      End Set
    End Property
    Public Property Tag As Object
    Public Property Visible As Boolean = True
  End Class

  Public Class GridSummaryItemCollection
    Inherits ObservableCollection(Of GridSummaryItem)
    Public Overloads Function Add(summaryType As SummaryItemType, fieldName As String) As GridSummaryItem
      Dim item As New GridSummaryItem With {.SummaryType = summaryType, .FieldName = fieldName}
      Add(item)
      Return item
    End Function
  End Class

  Public Class AutoGeneratingColumnEventArgs
    Inherits RoutedEventArgs
    Public Sub New(column As GridColumn)
      Me.Column = column
    End Sub
    Public ReadOnly Property Column As GridColumn
    Public Property Cancel As Boolean
  End Class
  Public Delegate Sub AutoGeneratingColumnEventHandler(sender As Object, e As AutoGeneratingColumnEventArgs)

  Public Class CustomRowAppearanceEventArgs
    Inherits EventArgs
    Public Sub New(rowHandle As Integer, [property] As DependencyProperty, originalValue As Object)
      Me.RowHandle = rowHandle
      Me.Property = [property]
      Me.OriginalValue = originalValue
      Me.Result = originalValue
    End Sub
    Public ReadOnly Property RowHandle As Integer
    Public ReadOnly Property [Property] As DependencyProperty
    Public ReadOnly Property OriginalValue As Object
    Public Property Result As Object
    Public Property Handled As Boolean
  End Class

  Public Class GridSelectionChangedEventArgs
    Inherits RoutedEventArgs
    Public Sub New(action As CollectionChangeAction, controllerRow As Integer)
      Me.Action = action
      Me.ControllerRow = controllerRow
    End Sub
    Public ReadOnly Property Action As CollectionChangeAction
    Public ReadOnly Property ControllerRow As Integer
  End Class
  Public Delegate Sub GridSelectionChangedEventHandler(sender As Object, e As GridSelectionChangedEventArgs)

  ''' <summary>Custom comparison of two rows of a column.</summary>
  Public Class CustomColumnSortEventArgs
    Inherits EventArgs
    Public Sub New(column As ColumnBase, value1 As Object, value2 As Object, listSourceRowIndex1 As Integer, listSourceRowIndex2 As Integer, sortOrder As ColumnSortOrder)
      Me.Column = column
      Me.Value1 = value1
      Me.Value2 = value2
      Me.ListSourceRowIndex1 = listSourceRowIndex1
      Me.ListSourceRowIndex2 = listSourceRowIndex2
      Me.SortOrder = sortOrder
    End Sub
    Public ReadOnly Property Column As ColumnBase
    Public ReadOnly Property Value1 As Object
    Public ReadOnly Property Value2 As Object
    Public ReadOnly Property ListSourceRowIndex1 As Integer
    Public ReadOnly Property ListSourceRowIndex2 As Integer
    Public ReadOnly Property SortOrder As ColumnSortOrder
    Public Property Result As Integer
    Public Property Handled As Boolean
  End Class
  Public Delegate Sub CustomColumnSortEventHandler(sender As Object, e As CustomColumnSortEventArgs)

  Public Class RowDoubleClickEventArgs
    Inherits RoutedEventArgs
    Public Sub New(hitInfo As Object, button As MouseButton, rowHandle As Integer, row As Object)
      Me.HitInfo = hitInfo
      Me.ChangedButton = button
      Me.RowHandle = rowHandle
      Me.Row = row
    End Sub
    Public ReadOnly Property HitInfo As Object
    Public ReadOnly Property ChangedButton As MouseButton
    Public ReadOnly Property RowHandle As Integer
    Public ReadOnly Property Row As Object
  End Class
  Public Delegate Sub RowDoubleClickEventHandler(sender As Object, e As RowDoubleClickEventArgs)

  Public Class CopyingToClipboardEventArgsBase
    Inherits RoutedEventArgs
    Public Property RowHandles As IEnumerable(Of Integer)
  End Class

  ''' <summary>A cell: row handle and column.</summary>
  Public MustInherit Class CellBase
    Public Sub New(rowHandle As Integer)
      Me.RowHandle = rowHandle
    End Sub
    Public ReadOnly Property RowHandle As Integer
  End Class
  Public Class GridCell
    Inherits CellBase
    Public Sub New(rowHandle As Integer, column As GridColumn)
      MyBase.New(rowHandle)
      Me.Column = column
    End Sub
    Public ReadOnly Property Column As GridColumn
  End Class
  Public Class TreeListCell
    Inherits CellBase
    Public Sub New(rowHandle As Integer, column As TreeListColumn)
      MyBase.New(rowHandle)
      Me.Column = column
    End Sub
    Public ReadOnly Property Column As TreeListColumn
  End Class

  ''' <summary>Data of a row given to cell templates.</summary>
  Public Class RowData
    Inherits DependencyObject
    Public Property Row As Object
    Public Property RowHandle As RowHandle
  End Class
  Public Class RowHandle
    Public Sub New(value As Integer)
      Me.Value = value
    End Sub
    Public ReadOnly Property Value As Integer
  End Class
  ''' <summary>Data of a cell given to cell templates.</summary>
  Public Class GridCellData
    Inherits DependencyObject
    Public Property Value As Object
    Public Property DisplayText As String
    Public Property Column As ColumnBase
    Public Property RowData As RowData
    Public ReadOnly Property Row As Object
      Get
        Return RowData?.Row
      End Get
    End Property
    Public ReadOnly Property View As DataViewBase
      Get
        Return Column?.View
      End Get
    End Property
  End Class

  ''' <summary>Where a grid menu opened and what it shows.</summary>
  Public Class GridMenuInfo
    Public Sub New(menu As DataControlPopupMenu, menuType As GridMenuType, column As ColumnBase)
      Me.Menu = menu
      Me.MenuType = menuType
      Me.Column = column
    End Sub
    Public ReadOnly Property Menu As DataControlPopupMenu
    Public ReadOnly Property MenuType As GridMenuType
    Public ReadOnly Property Column As ColumnBase
    Public ReadOnly Property View As DataViewBase
      Get
        Return Menu?.View
      End Get
    End Property
    Public ReadOnly Property DataControl As DataControlBase
      Get
        Return View?.DataControl
      End Get
    End Property
  End Class
  Public Class GridCellMenuInfo
    Inherits GridMenuInfo
    Public Sub New(menu As DataControlPopupMenu, column As ColumnBase, row As RowData)
      MyBase.New(menu, GridMenuType.RowCell, column)
      Me.Row = row
    End Sub
    Public ReadOnly Property Row As RowData
  End Class
  Public Class GridColumnMenuInfo
    Inherits GridMenuInfo
    Public Sub New(menu As DataControlPopupMenu, column As ColumnBase)
      MyBase.New(menu, GridMenuType.Column, column)
    End Sub
  End Class

  ''' <summary>The context menu of a grid view.</summary>
  Public Class DataControlPopupMenu
    Inherits PopupMenu
    Public Sub New(view As DataViewBase)
      Me.View = view
    End Sub
    Public ReadOnly Property View As DataViewBase
    Public Property MenuInfo As GridMenuInfo
  End Class

  Public Class GridMenuEventArgs
    Inherits RoutedEventArgs
    Public Sub New(menuInfo As GridMenuInfo)
      Me.MenuInfo = menuInfo
    End Sub
    Public ReadOnly Property MenuInfo As GridMenuInfo
    Public ReadOnly Property MenuType As GridMenuType
      Get
        Return MenuInfo.MenuType
      End Get
    End Property
    ''' <summary>Actions that change the menu before it shows (here: items to add).</summary>
    Public ReadOnly Property Customizations As New BarItemCollection
    ''' <summary>The links of the menu's items.</summary>
    Public ReadOnly Property Items As IList(Of BarItemLink)
      Get
        Return MenuInfo.Menu.ItemLinks
      End Get
    End Property
  End Class
  Public Delegate Sub GridMenuEventHandler(sender As Object, e As GridMenuEventArgs)

  ''' <summary>Rows, columns, selection and summaries of a data control over its ItemsSource.</summary>
  Public MustInherit Class DataControlBase
    Inherits Control
    Public Const InvalidRowHandle As Integer = Integer.MinValue + 1

    Public Shared ReadOnly ItemsSourceProperty As DependencyProperty = DependencyProperty.Register("ItemsSource", GetType(Object), GetType(DataControlBase), New FrameworkPropertyMetadata(Nothing, AddressOf OnItemsSourceChanged))
    Public Shared ReadOnly ViewProperty As DependencyProperty = DependencyProperty.Register("View", GetType(DataViewBase), GetType(DataControlBase), New FrameworkPropertyMetadata(Nothing, AddressOf OnViewChanged))
    Public Shared ReadOnly SelectedItemProperty As DependencyProperty = DependencyProperty.Register("SelectedItem", GetType(Object), GetType(DataControlBase), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))
    Public Shared ReadOnly CurrentItemProperty As DependencyProperty = DependencyProperty.Register("CurrentItem", GetType(Object), GetType(DataControlBase), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))
    Public Shared ReadOnly SelectionModeProperty As DependencyProperty = Reg("SelectionMode", GetType(MultiSelectMode), GetType(DataControlBase))
    Public Shared ReadOnly AutoGenerateColumnsProperty As DependencyProperty = Reg("AutoGenerateColumns", GetType(AutoGenerateColumnsMode), GetType(DataControlBase))
    Public Shared ReadOnly FilterStringProperty As DependencyProperty = DependencyProperty.Register("FilterString", GetType(String), GetType(DataControlBase), New FrameworkPropertyMetadata(Nothing, AddressOf OnFilterStringChanged))
    Public Shared ReadOnly ColumnsSourceProperty As DependencyProperty = Reg("ColumnsSource", GetType(IEnumerable), GetType(DataControlBase))
    Public Shared ReadOnly ClipboardCopyModeProperty As DependencyProperty = Reg("ClipboardCopyMode", GetType(ClipboardCopyMode), GetType(DataControlBase))
    Public Shared ReadOnly FilterChangedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("FilterChanged", RoutingStrategy.Direct, GetType(RoutedEventHandler), GetType(DataControlBase))

    Private Rows As New List(Of Object)
    Public ReadOnly Property SelectedItems As New ObservableCollection(Of Object)

    Public Event SelectionChanged As GridSelectionChangedEventHandler
    Public Event ItemsSourceChanged As EventHandler
    Public Event CustomColumnSort As CustomColumnSortEventHandler
    Public Event CustomSummary As CustomSummaryEventHandler
    Public Event SubstituteFilter As EventHandler(Of SubstituteFilterEventArgs)
    Public Custom Event FilterChanged As RoutedEventHandler
      AddHandler(value As RoutedEventHandler)
        [AddHandler](FilterChangedEvent, value)
      End AddHandler
      RemoveHandler(value As RoutedEventHandler)
        [RemoveHandler](FilterChangedEvent, value)
      End RemoveHandler
      RaiseEvent(sender As Object, e As RoutedEventArgs)
        DirectCast(sender, UIElement).RaiseEvent(e)
      End RaiseEvent
    End Event

    Public Property ItemsSource As Object
      Get
        Return GetValue(ItemsSourceProperty)
      End Get
      Set(value As Object)
        SetValue(ItemsSourceProperty, value)
      End Set
    End Property
    Public Property View As DataViewBase
      Get
        Return GetValue(ViewProperty)
      End Get
      Set(value As DataViewBase)
        SetValue(ViewProperty, value)
      End Set
    End Property
    Public Property SelectedItem As Object
      Get
        Return GetValue(SelectedItemProperty)
      End Get
      Set(value As Object)
        SetValue(SelectedItemProperty, value)
      End Set
    End Property
    Public Property CurrentItem As Object
      Get
        Return GetValue(CurrentItemProperty)
      End Get
      Set(value As Object)
        SetValue(CurrentItemProperty, value)
      End Set
    End Property
    Public Property SelectionMode As MultiSelectMode
      Get
        Return GetValue(SelectionModeProperty)
      End Get
      Set(value As MultiSelectMode)
        SetValue(SelectionModeProperty, value)
      End Set
    End Property
    Public Property AutoGenerateColumns As AutoGenerateColumnsMode
      Get
        Return GetValue(AutoGenerateColumnsProperty)
      End Get
      Set(value As AutoGenerateColumnsMode)
        SetValue(AutoGenerateColumnsProperty, value)
      End Set
    End Property
    Public Property FilterString As String
      Get
        Return GetValue(FilterStringProperty)
      End Get
      Set(value As String)
        SetValue(FilterStringProperty, value)
      End Set
    End Property
    Public Property FilterCriteria As DevExpress.Data.Filtering.CriteriaOperator
      Get
        Return DevExpress.Data.Filtering.CriteriaOperator.TryParse(FilterString)
      End Get
      Set(value As DevExpress.Data.Filtering.CriteriaOperator)
        FilterString = If(value Is Nothing, Nothing, value.ToString())
      End Set
    End Property
    Public Property ColumnsSource As IEnumerable
      Get
        Return GetValue(ColumnsSourceProperty)
      End Get
      Set(value As IEnumerable)
        SetValue(ColumnsSourceProperty, value)
      End Set
    End Property
    Public Property ClipboardCopyMode As ClipboardCopyMode
      Get
        Return GetValue(ClipboardCopyModeProperty)
      End Get
      Set(value As ClipboardCopyMode)
        SetValue(ClipboardCopyModeProperty, value)
      End Set
    End Property
    Public Property AutoExpandAllGroups As Boolean
    Public Property AutoPopulateColumns As Boolean

    ''' <summary>The columns of this control (grid or tree list columns).</summary>
    Public MustOverride ReadOnly Property ColumnsCore As IList(Of ColumnBase)

    Private Shared Sub OnItemsSourceChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
      Dim c = DirectCast(d, DataControlBase)
      c.RefreshData()
      c.OnItemsSourceChanged()
    End Sub
    Protected Overridable Sub OnItemsSourceChanged()
      RaiseEvent ItemsSourceChanged(Me, EventArgs.Empty)
    End Sub
    Private Shared Sub OnViewChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
      Dim c = DirectCast(d, DataControlBase)
      Dim oldView = TryCast(e.OldValue, DataViewBase)
      If oldView IsNot Nothing Then oldView.DataControl = Nothing : c.RemoveLogicalChild(oldView)
      Dim newView = TryCast(e.NewValue, DataViewBase)
      ' The view is a logical child of the grid, so it takes the grid's DataContext (its command bindings).
      If newView IsNot Nothing Then newView.DataControl = c : c.AddLogicalChild(newView)
    End Sub
    Private Shared Sub OnFilterStringChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
      Dim c = DirectCast(d, DataControlBase)
      c.RefreshData()
      c.RaiseEvent(New RoutedEventArgs(FilterChangedEvent, c))
    End Sub

    ''' <summary>Rebuilds the row list from ItemsSource (a DataTable is read through its DefaultView).</summary>
    Public Overridable Sub RefreshData()
      Rows = New List(Of Object)
      Dim src = ItemsSource
      If TypeOf src Is DataTable Then src = DirectCast(src, DataTable).DefaultView
      Dim en = TryCast(src, IEnumerable)
      If en IsNot Nothing Then
        Dim filter = ActiveFilter()
        Rows.AddRange(en.Cast(Of Object).Where(Function(r) New DevExpress.Data.Filtering.CriteriaEvaluator(Function(f) ReadField(r, f)).Fit(filter)))
      End If
      SelectedItems.Clear()
      ApplySort()
      OnRowsChanged()
    End Sub

    ''' <summary>Called after the rows were rebuilt or re-sorted.</summary>
    Protected Overridable Sub OnRowsChanged()
    End Sub

    ''' <summary>The rows in their current order (after filter and sort).</summary>
    Public ReadOnly Property VisibleRows As IList(Of Object)
      Get
        Return Rows.AsReadOnly()
      End Get
    End Property

    ''' <summary>The filter in force: FilterString and the search text of the view (Contains over the visible columns), passed through SubstituteFilter.</summary>
    Private Function ActiveFilter() As DevExpress.Data.Filtering.CriteriaOperator
      Dim filter = FilterCriteria
      Dim search = View?.SearchString
      If Not String.IsNullOrWhiteSpace(search) Then
        Dim cols = ColumnsCore.Where(Function(c) c.Visible AndAlso Not String.IsNullOrEmpty(c.FieldName)).ToList()
        If cols.Count > 0 Then
          Dim searchOp = New DevExpress.Data.Filtering.GroupOperator(DevExpress.Data.Filtering.GroupOperatorType.Or,
            cols.Select(Function(c) CType(New DevExpress.Data.Filtering.FunctionOperator(DevExpress.Data.Filtering.FunctionOperatorType.Contains, New DevExpress.Data.Filtering.OperandProperty(c.FieldName), New DevExpress.Data.Filtering.OperandValue(search.Trim())), DevExpress.Data.Filtering.CriteriaOperator)).ToArray())
          filter = DevExpress.Data.Filtering.CriteriaOperator.And(filter, searchOp)
        End If
      End If
      If filter Is Nothing Then Return Nothing
      Dim e As New SubstituteFilterEventArgs(filter)
      RaiseEvent SubstituteFilter(Me, e)
      Return e.Filter
    End Function

    ''' <summary>The sort of the rows: field names and orders, first key first.</summary>
    Protected Overridable Function GetSortKeys() As IList(Of ColumnBase)
      Return ColumnsCore.Where(Function(c) c.IsSorted).OrderBy(Function(c) c.SortIndex).ToList()
    End Function

    ''' <summary>Orders the rows by the sort keys (stable), through CompareRows.</summary>
    Public Sub ApplySort()
      Dim keys = GetSortKeys()
      If keys.Count = 0 OrElse Rows.Count < 2 Then Return
      Dim indexed = Rows.Select(Function(r, i) (r, i)).ToList()
      Dim source = Rows
      indexed.Sort(Function(a, b)
                     For Each k In keys
                       Dim c = CompareValues(k, ReadField(a.r, k.FieldName), ReadField(b.r, k.FieldName), a.i, b.i)
                       If c <> 0 Then Return If(k.SortOrder = ColumnSortOrder.Descending, -c, c)
                     Next
                     Return a.i.CompareTo(b.i)
                   End Function)
      Rows = indexed.Select(Function(x) x.r).ToList()
      OnRowsChanged()
    End Sub

    ''' <summary>The rows after filter and sort.</summary>
    Public ReadOnly Property DataController As BaseGridController
      Get
        Return New BaseGridController(Function() Rows.ToList())
      End Get
    End Property

    ''' <summary>The type of a field: the DataTable column type, else the type of the row property.</summary>
    Public Function GetFieldType(fieldName As String) As Type
      Dim src = ItemsSource
      If TypeOf src Is DataView Then src = DirectCast(src, DataView).Table
      If TypeOf src Is DataTable Then
        Dim t = DirectCast(src, DataTable)
        If t.Columns.Contains(fieldName) Then Return t.Columns(fieldName).DataType
      End If
      If Rows.Count > 0 AndAlso Not TypeOf Rows(0) Is DataRowView Then
        Dim p = TypeDescriptor.GetProperties(Rows(0)).Find(fieldName, True)
        If p IsNot Nothing Then Return p.PropertyType
      End If
      Return GetType(Object)
    End Function

    Public ReadOnly Property VisibleRowCount As Integer
      Get
        Return Rows.Count
      End Get
    End Property
    Public Function IsValidRowHandle(rowHandle As Integer) As Boolean
      Return rowHandle >= 0 AndAlso rowHandle < Rows.Count
    End Function
    Public Function GetRow(rowHandle As Integer) As Object
      Return If(IsValidRowHandle(rowHandle), Rows(rowHandle), Nothing)
    End Function
    Public Function FindRow(row As Object) As Integer
      Dim i = Rows.IndexOf(row)
      Return If(i < 0, InvalidRowHandle, i)
    End Function

    ''' <summary>The value of a field of a row: a DataRowView column, an IDictionary key or a property.</summary>
    Public Function GetCellValue(rowHandle As Integer, fieldName As String) As Object
      Return ReadField(GetRow(rowHandle), fieldName)
    End Function
    Public Function GetCellValue(rowHandle As Integer, column As ColumnBase) As Object
      Return GetCellValue(rowHandle, column?.FieldName)
    End Function
    Public Function GetCellDisplayText(rowHandle As Integer, column As ColumnBase) As String
      Return FormatValue(GetCellValue(rowHandle, column), column)
    End Function
    Public Function GetCellDisplayText(rowHandle As Integer, fieldName As String) As String
      Return FormatValue(GetCellValue(rowHandle, fieldName), ColumnsCore.FirstOrDefault(Function(c) c.FieldName = fieldName))
    End Function
    Public Sub SetCellValue(rowHandle As Integer, fieldName As String, value As Object)
      Dim row = GetRow(rowHandle)
      If TypeOf row Is DataRowView Then
        DirectCast(row, DataRowView)(fieldName) = If(value, DBNull.Value)
      ElseIf row IsNot Nothing Then
        row.GetType().GetProperty(fieldName)?.SetValue(row, value)
      End If
    End Sub
    Public Sub SetCellValue(rowHandle As Integer, column As ColumnBase, value As Object)
      SetCellValue(rowHandle, column.FieldName, value)
    End Sub

    Friend Shared Function ReadField(row As Object, fieldName As String) As Object
      If row Is Nothing OrElse String.IsNullOrEmpty(fieldName) Then Return Nothing
      If TypeOf row Is DataRowView Then
        Dim drv = DirectCast(row, DataRowView)
        If drv.Row.Table.Columns.Contains(fieldName) Then Return drv(fieldName)
        Return Nothing
      End If
      If TypeOf row Is DataRow Then Return DirectCast(row, DataRow)(fieldName)
      If TypeOf row Is IDictionary Then Return DirectCast(row, IDictionary)(fieldName)
      Dim p = TypeDescriptor.GetProperties(row).Find(fieldName, True)
      Return p?.GetValue(row)
    End Function

    Friend Shared Function FormatValue(value As Object, column As ColumnBase) As String
      If value Is Nothing OrElse TypeOf value Is DBNull Then Return String.Empty
      Dim fmt = column?.EditSettings?.DisplayFormat
      If Not String.IsNullOrEmpty(fmt) Then
        If fmt.Contains("{0") Then Return String.Format(fmt, value)
        Dim f = TryCast(value, IFormattable)
        If f IsNot Nothing Then Return f.ToString(fmt, Globalization.CultureInfo.CurrentCulture)
      End If
      Return Convert.ToString(value, Globalization.CultureInfo.CurrentCulture)
    End Function

    ' ---- selection ----
    Protected Sub RaiseSelectionChanged(e As GridSelectionChangedEventArgs)
      RaiseEvent SelectionChanged(Me, e)
    End Sub
    Public Function GetSelectedRowHandles() As Integer()
      Return SelectedItems.Select(Function(r) Rows.IndexOf(r)).Where(Function(i) i >= 0).ToArray()
    End Function
    Public Sub SelectItem(rowHandle As Integer)
      Dim row = GetRow(rowHandle)
      If row IsNot Nothing AndAlso Not SelectedItems.Contains(row) Then
        SelectedItems.Add(row)
        If SelectedItem Is Nothing Then SelectedItem = row
        RaiseEvent SelectionChanged(Me, New GridSelectionChangedEventArgs(CollectionChangeAction.Add, rowHandle))
      End If
    End Sub
    Public Sub UnselectItem(rowHandle As Integer)
      Dim row = GetRow(rowHandle)
      If row IsNot Nothing AndAlso SelectedItems.Remove(row) Then
        If Object.Equals(SelectedItem, row) Then SelectedItem = SelectedItems.FirstOrDefault()
        RaiseEvent SelectionChanged(Me, New GridSelectionChangedEventArgs(CollectionChangeAction.Remove, rowHandle))
      End If
    End Sub
    Public Sub SelectAll()
      SelectedItems.Clear()
      For Each r In Rows
        SelectedItems.Add(r)
      Next
      SelectedItem = Rows.FirstOrDefault()
      RaiseEvent SelectionChanged(Me, New GridSelectionChangedEventArgs(CollectionChangeAction.Refresh, InvalidRowHandle))
    End Sub
    Public Sub UnselectAll()
      SelectedItems.Clear()
      SelectedItem = Nothing
      RaiseEvent SelectionChanged(Me, New GridSelectionChangedEventArgs(CollectionChangeAction.Refresh, InvalidRowHandle))
    End Sub



    ''' <summary>
    ''' CustomColumnSort is never raised by this stub: rows are ordered only by Comparer.Default on
    ''' the raw values, with DBNull treated as Nothing. DevExpress raises CustomColumnSort to let
    ''' handler code decide the order of columns set up for custom sorting.
    ''' </summary>
    Private Function CompareValues(column As ColumnBase, v1 As Object, v2 As Object, rowHandle1 As Integer, rowHandle2 As Integer) As Integer
      Return Comparer.Default.Compare(If(TypeOf v1 Is DBNull, Nothing, v1), If(TypeOf v2 Is DBNull, Nothing, v2))
    End Function


    ' ---- layout ----

    ''' <summary>Saves columns and filter as XML; each property is asked through DXSerializer.AllowProperty.</summary>
    Public Sub SaveLayoutToStream(stream As IO.Stream)
      ' This stub writes its own small XML format: the filter, a few column properties and format
      ' conditions as field name and expression only. The result is much less than a DevExpress
      ' layout, and layouts from one cannot be read by the other.
      Dim root As New XElement("Layout")
      Dim allowed = Function(name As String, owner As Object)
                      Dim e As New Core.Serialization.AllowPropertyEventArgs(Core.Serialization.DXSerializer.AllowPropertyEvent, Me, name, owner)
                      Me.[RaiseEvent](e)
                      Return e.Allow
                    End Function
      If allowed("FilterString", Me) AndAlso FilterString IsNot Nothing Then root.Add(New XElement("FilterString", FilterString))
      For Each c In ColumnsCore
        Dim x As New XElement("Column")
        For Each p In {"FieldName", "Header", "Width", "Visible", "VisibleIndex", "SortOrder", "SortIndex"}
          If allowed(p, c) Then
            Dim v = c.GetType().GetProperty(p).GetValue(c)
            If v IsNot Nothing Then x.Add(New XAttribute(p, Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)))
          End If
        Next
        If TypeOf c Is GridColumnBase AndAlso allowed("GroupIndex", c) Then x.Add(New XAttribute("GroupIndex", DirectCast(c, GridColumnBase).GroupIndex))
        root.Add(x)
      Next
      If allowed("FormatConditions", View) AndAlso View IsNot Nothing Then
        Dim fc As New XElement("FormatConditions")
        For Each f In View.FormatConditions
          fc.Add(New XElement("FormatCondition", New XAttribute("FieldName", If(f.FieldName, "")), New XAttribute("Expression", If(f.Expression, ""))))
        Next
        root.Add(fc)
      End If
      root.Save(stream)
      stream.Position = 0
    End Sub

    ''' <summary>Restores what SaveLayoutToStream wrote, matching columns by field name.</summary>
    Public Sub RestoreLayoutFromStream(stream As IO.Stream)
      Dim root = XElement.Load(stream)
      Dim filter = root.Element("FilterString")
      If filter IsNot Nothing Then FilterString = filter.Value
      For Each x In root.Elements("Column")
        Dim c = ColumnsCore.FirstOrDefault(Function(col) col.FieldName = CStr(x.Attribute("FieldName")))
        If c Is Nothing Then Continue For
        If x.Attribute("Width") IsNot Nothing Then c.Width = New GridColumnWidth(Double.Parse(x.Attribute("Width").Value, Globalization.CultureInfo.InvariantCulture))
        If x.Attribute("Visible") IsNot Nothing Then c.Visible = Boolean.Parse(x.Attribute("Visible").Value)
        If x.Attribute("VisibleIndex") IsNot Nothing Then c.VisibleIndex = Integer.Parse(x.Attribute("VisibleIndex").Value)
        If x.Attribute("SortOrder") IsNot Nothing Then c.SortOrder = [Enum].Parse(GetType(ColumnSortOrder), x.Attribute("SortOrder").Value)
        If x.Attribute("SortIndex") IsNot Nothing Then c.SortIndex = Integer.Parse(x.Attribute("SortIndex").Value)
        If TypeOf c Is GridColumnBase AndAlso x.Attribute("GroupIndex") IsNot Nothing Then DirectCast(c, GridColumnBase).GroupIndex = Integer.Parse(x.Attribute("GroupIndex").Value)
      Next
      Dim fcs = root.Element("FormatConditions")
      If fcs IsNot Nothing AndAlso View IsNot Nothing Then
        View.FormatConditions.Clear()
        For Each f In fcs.Elements("FormatCondition")
          View.FormatConditions.Add(New FormatCondition With {.FieldName = CStr(f.Attribute("FieldName")), .Expression = CStr(f.Attribute("Expression"))})
        Next
      End If
    End Sub
  End Class

  ''' <summary>The data grid.</summary>
  <ContentProperty("Columns")>
  Public Class GridControl
    Inherits DataControlBase
    Public ReadOnly Property Columns As New GridColumnCollection
    ''' <summary>
    ''' This stub keeps total summaries only as items. It never computes their values and never
    ''' shows a summary row, and CustomSummary is never raised. DevExpress calculates each summary,
    ''' shows it in the summary panel and raises CustomSummary for custom summary types.
    ''' </summary>
    Public ReadOnly Property TotalSummary As New GridSummaryItemCollection
    ''' <summary>The sort of the grid; changing it re-sorts the columns and the rows.</summary>
    Public ReadOnly Property SortInfo As New GridSortInfoCollection
    Public Event AutoGeneratingColumn As AutoGeneratingColumnEventHandler

    Public Sub New()
      AddHandler Columns.CollectionChanged, Sub(s, e)
                                              If e.NewItems IsNot Nothing Then
                                                For Each c As GridColumn In e.NewItems
                                                  c.OwnerControl = Me
                                                Next
                                              End If
                                            End Sub
      AddHandler SortInfo.CollectionChanged, Sub(s, e) SyncSortFromInfo()
      Template = DefaultTemplate
      AddHandler Columns.CollectionChanged, Sub() Present()
      CommandBindings.Add(New CommandBinding(GridCommand.ExportToClipboard, Sub() View?.CopyToClipboard(), AddressOf CanExport))
      For Each pair In {(GridCommand.ExportToXlsx, "xlsx"), (GridCommand.ExportToHtml, "html"), (GridCommand.ExportToCsv, "csv"), (GridCommand.ExportToPdf, "pdf"), (GridCommand.ExportToImage, "png")}
        Dim ext = pair.Item2
        CommandBindings.Add(New CommandBinding(pair.Item1, Sub() ExportWithDialog(ext), AddressOf CanExport))
      Next
      ' The stand-in writes no legacy .xls workbooks.
      CommandBindings.Add(New CommandBinding(GridCommand.ExportToXls, Sub()
                                                                      End Sub, Sub(s, e) e.CanExecute = False))
      ' A grid without a View set in XAML or code shows its default view.
      View = CreateDefaultView()
    End Sub

    ''' <summary>The view the grid shows until another is set: a table view.</summary>
    Protected Overridable Function CreateDefaultView() As DataViewBase
      Return New TableView()
    End Function

    ''' <summary>The grid is shown as a WPF DataGrid of its rows and visible columns: selection, double click and the grid menus go through this control and its view.</summary>
    Private Shared ReadOnly DefaultTemplate As ControlTemplate = New ControlTemplate(GetType(GridControl)) With {
      .VisualTree = New FrameworkElementFactory(GetType(DataGrid), "PART_DataGrid")}
    Private PresentedGrid As DataGrid
    Private SyncingSelection As Boolean

    Public Overrides Sub OnApplyTemplate()
      MyBase.OnApplyTemplate()
      PresentedGrid = TryCast(GetTemplateChild("PART_DataGrid"), DataGrid)
      If PresentedGrid Is Nothing Then Return
      With PresentedGrid
        .AutoGenerateColumns = False
        ' The presented grid is always read-only here. AllowEditing on the view or a column
        ' therefore never lets a cell be edited in place, unlike DevExpress, where those settings
        ' open cell editors.
        .IsReadOnly = True
        .CanUserSortColumns = False
        ' In this stub, MultiSelectMode.Row maps to single selection, and only Cell gives extended
        ' selection. In DevExpress, Row lets the user select several rows at once.
        .SelectionMode = If(SelectionMode = MultiSelectMode.None OrElse SelectionMode = MultiSelectMode.Row, DataGridSelectionMode.Single, DataGridSelectionMode.Extended)
      End With
      AddHandler PresentedGrid.SelectionChanged, AddressOf OnPresentedSelectionChanged
      AddHandler PresentedGrid.MouseDoubleClick, AddressOf OnPresentedDoubleClick
      ' The view is not in the visual tree: the grid's left-button release is raised on it.
      PresentedGrid.AddHandler(UIElement.MouseLeftButtonUpEvent, New MouseButtonEventHandler(Sub(s, e) View?.RaiseEvent(New MouseButtonEventArgs(e.MouseDevice, e.Timestamp, e.ChangedButton) With {.RoutedEvent = UIElement.MouseLeftButtonUpEvent, .Source = View})), True)
      AddHandler PresentedGrid.PreviewMouseRightButtonUp, AddressOf OnPresentedRightClick
      AddHandler PresentedGrid.Sorting, AddressOf OnPresentedSorting
      Present()
    End Sub

    Protected Overrides Sub OnRowsChanged()
      MyBase.OnRowsChanged()
      Present()
    End Sub

    ''' <summary>Shows the current rows and the visible columns (in VisibleIndex order).</summary>
    Public Sub Present()
      If PresentedGrid Is Nothing Then Return
      PresentedGrid.Columns.Clear()
      Dim byIndexer = TypeOf VisibleRows.FirstOrDefault() Is DataRowView OrElse TypeOf ItemsSource Is DataTable OrElse TypeOf ItemsSource Is DataView
      For Each c In Columns.Where(Function(x) x.Visible).OrderBy(Function(x) If(x.VisibleIndex < 0, Integer.MaxValue, x.VisibleIndex))
        ' Each visible column becomes a plain text column bound to its field. This stub does not
        ' apply CellTemplate, Width, Fixed, HeaderToolTip or format conditions. It also shows no
        ' group panel, search panel, auto filter row or summary row, all of which DevExpress
        ' renders from these settings.
        PresentedGrid.Columns.Add(New DataGridTextColumn With {.Header = c.HeaderCaption, .Binding = New Binding(If(byIndexer, "[" & c.FieldName & "]", c.FieldName)) With {.Mode = BindingMode.OneWay, .StringFormat = c.EditSettings?.DisplayFormat}, .SortMemberPath = c.FieldName, .SortDirection = If(c.SortOrder = ColumnSortOrder.None, CType(Nothing, ListSortDirection?), If(c.SortOrder = ColumnSortOrder.Ascending, ListSortDirection.Ascending, ListSortDirection.Descending))})
      Next
      PresentedGrid.ItemsSource = VisibleRows.ToList()
    End Sub

    Private Sub OnPresentedSelectionChanged(sender As Object, e As SelectionChangedEventArgs)
      If SyncingSelection Then Return
      SyncingSelection = True
      SelectedItems.Clear()
      For Each i In PresentedGrid.SelectedItems
        SelectedItems.Add(i)
      Next
      SelectedItem = PresentedGrid.SelectedItem
      CurrentItem = PresentedGrid.SelectedItem
      If View IsNot Nothing Then View.FocusedRowHandle = FindRow(PresentedGrid.SelectedItem)
      SyncingSelection = False
      RaiseSelectionChanged(New GridSelectionChangedEventArgs(CollectionChangeAction.Refresh, FindRow(PresentedGrid.SelectedItem)))
    End Sub

    Private Sub OnPresentedDoubleClick(sender As Object, e As MouseButtonEventArgs)
      Dim row = TryCast(e.OriginalSource, DependencyObject)
      Dim item = If(ItemsControl.ContainerFromElement(PresentedGrid, row), Nothing)
      Dim dgRow = TryCast(item, DataGridRow)
      If dgRow Is Nothing Then Return
      TryCast(View, TableView)?.OnRowDoubleClick(FindRow(dgRow.Item), e.ChangedButton)
    End Sub

    ''' <summary>A right click opens the column menu on a header and the row cell menu on a cell.</summary>
    Private Sub OnPresentedRightClick(sender As Object, e As MouseButtonEventArgs)
      If View Is Nothing Then Return
      Dim src = TryCast(e.OriginalSource, DependencyObject)
      Dim header = DevExpress.Xpf.Core.Native.LayoutHelper.FindParentObject(Of System.Windows.Controls.Primitives.DataGridColumnHeader)(src)
      If header IsNot Nothing AndAlso header.Column IsNot Nothing Then
        Dim col = ColumnOfPresented(header.Column)
        View.ShowMenu(Function(m) New GridColumnMenuInfo(m, col))
        e.Handled = True
        Return
      End If
      Dim cell = DevExpress.Xpf.Core.Native.LayoutHelper.FindParentObject(Of DataGridCell)(src)
      If cell IsNot Nothing Then
        Dim col = ColumnOfPresented(cell.Column)
        Dim handle = FindRow(cell.DataContext)
        View.ShowMenu(Function(m) New GridCellMenuInfo(m, col, New RowData With {.Row = cell.DataContext, .RowHandle = New RowHandle(handle)}))
        e.Handled = True
      End If
    End Sub

    Private Function ColumnOfPresented(c As DataGridColumn) As GridColumn
      Return Columns.FirstOrDefault(Function(x) Object.Equals(x.HeaderCaption, c?.Header))
    End Function

    ''' <summary>A header click sorts through the view (Shift adds a key, Ctrl removes it).</summary>
    Private Sub OnPresentedSorting(sender As Object, e As DataGridSortingEventArgs)
      e.Handled = True
      Dim col = ColumnOfPresented(e.Column)
      Dim tv = TryCast(View, TableView)
      If col IsNot Nothing AndAlso tv IsNot Nothing Then tv.ClickColumnHeader(col, Keyboard.Modifiers.HasFlag(ModifierKeys.Shift), Keyboard.Modifiers.HasFlag(ModifierKeys.Control))
    End Sub

    Private Sub CanExport(sender As Object, e As CanExecuteRoutedEventArgs)
      e.CanExecute = View IsNot Nothing
    End Sub

    ''' <summary>Asks for a file and exports the view's rows to it in the given format.</summary>
    Private Sub ExportWithDialog(ext As String)
      Dim dlg As New Microsoft.Win32.SaveFileDialog With {.DefaultExt = ext, .Filter = ext.ToUpperInvariant() & "|*." & ext}
      If dlg.ShowDialog(Window.GetWindow(Me)) <> True Then Return
      Select Case ext
        Case "xlsx" : View.ExportToXlsx(dlg.FileName)
        Case "html" : View.ExportToHtml(dlg.FileName)
        Case "csv" : View.ExportToCsv(dlg.FileName)
        Case "pdf" : View.ExportToPdf(dlg.FileName)
        Case Else : Call New DevExpress.Xpf.Printing.PrintableControlLink(View).ExportToImage(dlg.FileName)
      End Select
    End Sub

    Private Sub SyncSortFromInfo()
      For Each c In Columns
        Dim i = SortInfo.ToList().FindIndex(Function(x) String.Equals(x.FieldName, c.FieldName, StringComparison.OrdinalIgnoreCase))
        c.SortIndex = i
        c.SortOrder = If(i < 0, ColumnSortOrder.None, SortInfo(i).SortOrder)
      Next
      ApplySort()
    End Sub

    Public Overrides ReadOnly Property ColumnsCore As IList(Of ColumnBase)
      Get
        Return Columns.Cast(Of ColumnBase).ToList()
      End Get
    End Property

    ''' <summary>The stand-in builds no group rows (rows stay flat), so no handle is a group row.</summary>
    Public Function IsGroupRowHandle(rowHandle As Integer) As Boolean
      Return False
    End Function
    ''' <summary>
    ''' Because this stub never builds group rows, a group has no children here: the count is always
    ''' 0, and the next method always gives InvalidRowHandle. DevExpress returns the real child
    ''' count and child handles of a group row.
    ''' </summary>
    Public Function GetChildRowCount(groupRowHandle As Integer) As Integer
      Return 0
    End Function
    Public Function GetChildRowHandle(groupRowHandle As Integer, childIndex As Integer) As Integer
      Return InvalidRowHandle
    End Function
    ''' <summary>
    ''' GroupBy only sets the column's GroupIndex to one more than the highest in use. The rows stay
    ''' flat and keep their order, whereas DevExpress gathers them under group rows.
    ''' </summary>
    Public Sub GroupBy(fieldName As String)
      Dim c = Columns.GetColumnByFieldName(fieldName)
      If c IsNot Nothing Then c.GroupIndex = Columns.Max(Function(x) x.GroupIndex) + 1
    End Sub

    ''' <summary>With AutoGenerateColumns on, one column per field of the source, each announced by AutoGeneratingColumn.</summary>
    Public Sub PopulateColumns()
      Dim fields As New List(Of String)
      Dim src = ItemsSource
      If TypeOf src Is DataView Then src = DirectCast(src, DataView).Table
      If TypeOf src Is DataTable Then
        fields.AddRange(DirectCast(src, DataTable).Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
      ElseIf VisibleRowCount > 0 Then
        fields.AddRange(TypeDescriptor.GetProperties(GetRow(0)).Cast(Of PropertyDescriptor).Select(Function(p) p.Name))
      End If
      If AutoGenerateColumns = AutoGenerateColumnsMode.RemoveOld Then Columns.Clear()
      For Each f In fields
        If Columns.GetColumnByFieldName(f) IsNot Nothing Then Continue For
        Dim col As New GridColumn With {.FieldName = f}
        Dim e As New AutoGeneratingColumnEventArgs(col)
        RaiseEvent AutoGeneratingColumn(Me, e)
        If Not e.Cancel Then Columns.Add(col)
      Next
    End Sub

    Protected Overrides Sub OnItemsSourceChanged()
      If AutoGenerateColumns <> AutoGenerateColumnsMode.None OrElse AutoPopulateColumns Then PopulateColumns()
      MyBase.OnItemsSourceChanged()
    End Sub
  End Class

  ''' <summary>The tree list control.</summary>
  <ContentProperty("Columns")>
  Public Class TreeListControl
    Inherits DataControlBase
    Public ReadOnly Property Columns As New TreeListColumnCollection
    Public ReadOnly Property TotalSummary As New GridSummaryItemCollection
    Public Overrides ReadOnly Property ColumnsCore As IList(Of ColumnBase)
      Get
        Return Columns.Cast(Of ColumnBase).ToList()
      End Get
    End Property
  End Class

  Public Enum IconSetType
    None = -1
  End Enum
  Public Class IconSetFormat
    Public Property IconSetType As IconSetType = IconSetType.None
  End Class
  ''' <summary>A conditional format that shows icons by value.</summary>
  Public Class IconSetFormatCondition
    Inherits FormatCondition
    Public Shadows Property Format As New IconSetFormat
  End Class

  ''' <summary>One sort key of a grid.</summary>
  Public Class GridSortInfo
    Public Sub New()
    End Sub
    Public Sub New(fieldName As String, Optional sortOrder As ColumnSortOrder = ColumnSortOrder.Ascending)
      Me.FieldName = fieldName
      Me.SortOrder = sortOrder
    End Sub
    Public Property FieldName As String
    Public Property SortOrder As ColumnSortOrder = ColumnSortOrder.Ascending
  End Class
  Public Class GridSortInfoCollection
    Inherits ObservableCollection(Of GridSortInfo)
  End Class

  ''' <summary>A conditional format of a view.</summary>
  Public Class FormatCondition
    Inherits DependencyObject
    Public Property FieldName As String
    Public Property Expression As String
    Public Property Format As Object
  End Class

  Public Interface ITableView
    ReadOnly Property DataControl As DataControlBase
    Property ShowGroupPanel As Boolean
    Property ShowTotalSummary As Boolean
    Property ShowAutoFilterRow As Boolean
    Property AllowEditing As Boolean
    Property FocusedRowHandle As Integer
    ReadOnly Property FormatConditions As ObservableCollection(Of FormatCondition)
    Sub BestFitColumns()
  End Interface

  ''' <summary>A view of a data control: presentation options, menus, focus and export.</summary>
  Public MustInherit Class DataViewBase
    Inherits Control
    Implements DevExpress.Xpf.Printing.IPrintableControl

    Public Shared ReadOnly AllowEditingProperty As DependencyProperty = Reg("AllowEditing", GetType(Boolean), GetType(DataViewBase), True)
    Public Shared ReadOnly ShowTotalSummaryProperty As DependencyProperty = Reg("ShowTotalSummary", GetType(Boolean), GetType(DataViewBase))
    Public Shared ReadOnly ShowFixedTotalSummaryProperty As DependencyProperty = Reg("ShowFixedTotalSummary", GetType(Boolean), GetType(DataViewBase))
    Public Shared ReadOnly ShowSearchPanelModeProperty As DependencyProperty = Reg("ShowSearchPanelMode", GetType(ShowSearchPanelMode), GetType(DataViewBase))
    Public Shared ReadOnly SearchStringProperty As DependencyProperty = DependencyProperty.Register("SearchString", GetType(String), GetType(DataViewBase), New FrameworkPropertyMetadata(Nothing, Sub(d, e) DirectCast(d, DataViewBase).DataControl?.RefreshData()))
    Public Shared ReadOnly FocusedRowHandleProperty As DependencyProperty = Reg("FocusedRowHandle", GetType(Integer), GetType(DataViewBase), DataControlBase.InvalidRowHandle)
    Public Shared ReadOnly AllowColumnMenuProperty As DependencyProperty = Reg("AllowColumnMenu", GetType(Boolean), GetType(DataViewBase), True)
    Public Shared ReadOnly AutoScrollOnSortingProperty As DependencyProperty = Reg("AutoScrollOnSorting", GetType(Boolean), GetType(DataViewBase), True)
    Public Shared ReadOnly ClipboardModeProperty As DependencyProperty = Reg("ClipboardMode", GetType(ClipboardMode), GetType(DataViewBase))
    Public Shared ReadOnly ColumnFilterPopupModeProperty As DependencyProperty = Reg("ColumnFilterPopupMode", GetType(ColumnFilterPopupMode), GetType(DataViewBase))
    Public Shared ReadOnly ShowSearchPanelCloseButtonProperty As DependencyProperty = Reg("ShowSearchPanelCloseButton", GetType(Boolean), GetType(DataViewBase), True)
    Public Shared ReadOnly ShowSearchPanelFindButtonProperty As DependencyProperty = Reg("ShowSearchPanelFindButton", GetType(Boolean), GetType(DataViewBase))
    Public Shared ReadOnly ShowGridMenuEvent As RoutedEvent = EventManager.RegisterRoutedEvent("ShowGridMenu", RoutingStrategy.Direct, GetType(GridMenuEventHandler), GetType(DataViewBase))

    Public Property DataControl As DataControlBase
    ''' <summary>
    ''' CustomRowAppearance is declared but never raised in this stub. DevExpress raises it for rows
    ''' as they are drawn, so their appearance can be changed.
    ''' </summary>
    Public Event CustomRowAppearance As EventHandler(Of CustomRowAppearanceEventArgs)

    ''' <summary>
    ''' In this stub, format conditions are only stored, and written and read with the layout. They
    ''' never change how a cell looks, unlike DevExpress, which applies them to the cells they
    ''' match.
    ''' </summary>
    Public ReadOnly Property FormatConditions As New ObservableCollection(Of FormatCondition)
    Public ReadOnly Property Behaviors As New ObservableCollection(Of Object)
    Public Property ColumnHeaderDragIndicatorTemplate As DataTemplate

    Public Custom Event ShowGridMenu As GridMenuEventHandler
      AddHandler(value As GridMenuEventHandler)
        [AddHandler](ShowGridMenuEvent, value)
      End AddHandler
      RemoveHandler(value As GridMenuEventHandler)
        [RemoveHandler](ShowGridMenuEvent, value)
      End RemoveHandler
      RaiseEvent(sender As Object, e As GridMenuEventArgs)
        DirectCast(sender, UIElement).RaiseEvent(e)
      End RaiseEvent
    End Event

    Public Property AllowEditing As Boolean
      Get
        Return GetValue(AllowEditingProperty)
      End Get
      Set(value As Boolean)
        SetValue(AllowEditingProperty, value)
      End Set
    End Property
    Public Property ShowTotalSummary As Boolean
      Get
        Return GetValue(ShowTotalSummaryProperty)
      End Get
      Set(value As Boolean)
        SetValue(ShowTotalSummaryProperty, value)
      End Set
    End Property
    Public Property ShowFixedTotalSummary As Boolean
      Get
        Return GetValue(ShowFixedTotalSummaryProperty)
      End Get
      Set(value As Boolean)
        SetValue(ShowFixedTotalSummaryProperty, value)
      End Set
    End Property
    Public Property ShowSearchPanelMode As ShowSearchPanelMode
      Get
        Return GetValue(ShowSearchPanelModeProperty)
      End Get
      Set(value As ShowSearchPanelMode)
        SetValue(ShowSearchPanelModeProperty, value)
      End Set
    End Property
    Public Property SearchString As String
      Get
        Return GetValue(SearchStringProperty)
      End Get
      Set(value As String)
        SetValue(SearchStringProperty, value)
      End Set
    End Property
    Public Property FocusedRowHandle As Integer
      Get
        Return GetValue(FocusedRowHandleProperty)
      End Get
      Set(value As Integer)
        SetValue(FocusedRowHandleProperty, value)
      End Set
    End Property
    Public Property AllowColumnMenu As Boolean
      Get
        Return GetValue(AllowColumnMenuProperty)
      End Get
      Set(value As Boolean)
        SetValue(AllowColumnMenuProperty, value)
      End Set
    End Property
    Public Property AllowPerPixelScrolling As Boolean

    ''' <summary>The grid this view belongs to.</summary>
    Public ReadOnly Property Grid As GridControl
      Get
        Return TryCast(DataControl, GridControl)
      End Get
    End Property

    ''' <summary>Opens the grid menu of a kind: builds the menu, raises ShowGridMenu and shows it.</summary>
    Public Function ShowMenu(menuInfoFactory As Func(Of DataControlPopupMenu, GridMenuInfo)) As DataControlPopupMenu
      Dim menu As New DataControlPopupMenu(Me)
      Dim info = menuInfoFactory(menu)
      menu.MenuInfo = info
      menu.Items.AddRange(CreateDefaultMenuItems(info))
      Dim e As New GridMenuEventArgs(info) With {.RoutedEvent = ShowGridMenuEvent, .Source = Me}
      Me.[RaiseEvent](e)
      For Each c In e.Customizations.ToList()
        If TypeOf c Is IControllerAction Then
          DirectCast(c, IControllerAction).Execute(menu.Items)
        Else
          menu.Items.Add(c)
        End If
      Next
      menu.ShowPopup(Me)
      Return menu
    End Function

    ''' <summary>
    ''' BestFitColumns does nothing in this stub. DevExpress resizes each column to fit its content.
    ''' </summary>
    Public Overridable Sub BestFitColumns()
    End Sub

    ''' <summary>The built-in items of a grid menu: sorting, column chooser and search panel on column menus; summary kinds on total summary menus.</summary>
    Protected Overridable Function CreateDefaultMenuItems(info As GridMenuInfo) As IEnumerable(Of BarItem)
      Dim items As New List(Of BarItem)
      Dim col = info.Column
      Dim mk = Function(name As String, caption As String, action As Action) New BarButtonItem With {.Name = name, .Content = caption, .Command = New DevExpress.Mvvm.DelegateCommand(action)}
      Select Case info.MenuType
        Case GridMenuType.Column
          If col IsNot Nothing Then
            items.Add(mk("ItemSortAscending", "Sort Ascending", Sub() SortColumn(col, ColumnSortOrder.Ascending)))
            items.Add(mk("ItemSortDescending", "Sort Descending", Sub() SortColumn(col, ColumnSortOrder.Descending)))
            items.Add(mk("ItemClearSorting", "Clear Sorting", Sub() SortColumn(col, ColumnSortOrder.None)))
          End If
          items.Add(New BarItemSeparator With {.Name = "ItemSeparatorColumnChooser"})
          items.Add(mk("ItemColumnChooser", "Column Chooser", Sub() ShowColumnChooser()))
          items.Add(mk("SearchPanel", "Show Search Panel", Sub() ShowSearchPanelMode = If(ShowSearchPanelMode = ShowSearchPanelMode.Always, ShowSearchPanelMode.Never, ShowSearchPanelMode.Always)))
        Case GridMenuType.TotalSummary, GridMenuType.FixedTotalSummary
          Dim grid = TryCast(DataControl, GridControl)
          If col IsNot Nothing AndAlso grid IsNot Nothing Then
            For Each kind In {SummaryItemType.Sum, SummaryItemType.Min, SummaryItemType.Max, SummaryItemType.Count, SummaryItemType.Average}
              Dim k = kind
              Dim existing = grid.TotalSummary.FirstOrDefault(Function(x) x.FieldName = col.FieldName AndAlso x.SummaryType = k)
              Dim item As New BarCheckItem With {.Name = "Item" & k.ToString(), .Content = k.ToString(), .IsChecked = existing IsNot Nothing}
              item.Command = New DevExpress.Mvvm.DelegateCommand(Sub()
                                                                   Dim current = grid.TotalSummary.FirstOrDefault(Function(x) x.FieldName = col.FieldName AndAlso x.SummaryType = k)
                                                                   If current Is Nothing Then grid.TotalSummary.Add(k, col.FieldName) Else grid.TotalSummary.Remove(current)
                                                                 End Sub)
              items.Add(item)
            Next
          End If
      End Select
      Return items
    End Function

    Private Sub SortColumn(col As ColumnBase, order As ColumnSortOrder)
      Dim grid = TryCast(DataControl, GridControl)
      If grid Is Nothing Then
        col.SortOrder = order
        DataControl?.ApplySort()
        Return
      End If
      Dim existing = grid.SortInfo.FirstOrDefault(Function(x) x.FieldName = col.FieldName)
      If existing IsNot Nothing Then grid.SortInfo.Remove(existing)
      If order <> ColumnSortOrder.None Then grid.SortInfo.Add(New GridSortInfo(col.FieldName, order))
    End Sub

    ''' <summary>True while a cell editor is open (the stand-in opens none).</summary>
    Public ReadOnly Property IsEditing As Boolean
      Get
        Return False
      End Get
    End Property
    ''' <summary>Ends an open edit; with no editor open there is nothing to commit.</summary>
    Public Function CommitEditing() As Boolean
      Return True
    End Function

    ''' <summary>The view's commands (search panel).</summary>
    Public ReadOnly Property Commands As DataViewCommands
      Get
        If _Commands Is Nothing Then _Commands = New DataViewCommands(Me)
        Return _Commands
      End Get
    End Property
    Private _Commands As DataViewCommands


    ''' <summary>Copies the selected rows (all rows when none) as tab separated text with headers.</summary>
    Public Sub CopyToClipboard()
      Dim dc = DataControl
      If dc Is Nothing Then Return
      Dim rowHandles = dc.GetSelectedRowHandles()
      If rowHandles.Length = 0 Then rowHandles = Enumerable.Range(0, dc.VisibleRowCount).ToArray()
      ' Only plain text reaches the clipboard here, so ClipboardMode.Formatted has no effect.
      ' DevExpress then also places formatted data on the clipboard.
      Clipboard.SetText(ToDelimitedText(rowHandles, vbTab, dc.ClipboardCopyMode <> ClipboardCopyMode.ExcludeHeader))
    End Sub

    Friend Function ToDelimitedText(rowHandles As IEnumerable(Of Integer), separator As String, withHeader As Boolean) As String
      Dim dc = DataControl
      Dim cols = dc.ColumnsCore.Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex).ToList()
      Dim sb As New Text.StringBuilder
      If withHeader Then sb.AppendLine(String.Join(separator, cols.Select(Function(c) Convert.ToString(c.HeaderCaption))))
      For Each h In rowHandles
        sb.AppendLine(String.Join(separator, cols.Select(Function(c) dc.GetCellDisplayText(h, c))))
      Next
      Return sb.ToString()
    End Function

    Public Function GetPrintColumns() As String() Implements DevExpress.Xpf.Printing.IPrintableControl.GetPrintColumns
      Return PrintColumns().Select(Function(c) Convert.ToString(c.HeaderCaption)).ToArray()
    End Function
    Public Function GetPrintRows() As IList(Of Object()) Implements DevExpress.Xpf.Printing.IPrintableControl.GetPrintRows
      Dim dc = DataControl
      Dim cols = PrintColumns()
      Dim rows As New List(Of Object())
      If dc Is Nothing Then Return rows
      For h = 0 To dc.VisibleRowCount - 1
        Dim rh = h
        rows.Add(cols.Select(Function(c) dc.GetCellValue(rh, c)).ToArray())
      Next
      Return rows
    End Function
    Private Function PrintColumns() As List(Of ColumnBase)
      If DataControl Is Nothing Then Return New List(Of ColumnBase)
      Return DataControl.ColumnsCore.Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex).ToList()
    End Function
    Private Function Link() As DevExpress.Xpf.Printing.PrintableControlLink
      Return New DevExpress.Xpf.Printing.PrintableControlLink(Me)
    End Function

    Public Sub ExportToCsv(path As String)
      Link().ExportToCsv(path)
    End Sub
    Public Sub ExportToHtml(path As String)
      Link().ExportToHtml(path)
    End Sub
    Public Sub ExportToHtml(stream As IO.Stream, options As DevExpress.XtraPrinting.HtmlExportOptions)
      Dim tmp = IO.Path.GetTempFileName()
      Try
        Link().ExportToHtml(tmp)
        Dim bytes = IO.File.ReadAllBytes(tmp)
        stream.Write(bytes, 0, bytes.Length)
        stream.Position = 0
      Finally
        IO.File.Delete(tmp)
      End Try
    End Sub
    Public Sub ExportToXlsx(path As String)
      Link().ExportToXlsx(path)
    End Sub
    Public Sub ExportToXlsx(path As String, options As DevExpress.XtraPrinting.XlsxExportOptions)
      DevExpress.XtraPrinting.XlsxWriter.Write(path, If(options?.SheetName, "Sheet1"), GetPrintColumns(), GetPrintRows(), If(TypeOf options Is DevExpress.Export.IDataAwareExportOptions, DirectCast(options, DevExpress.Export.IDataAwareExportOptions).AllowHorzLines <> DevExpress.Utils.DefaultBoolean.False, True))
    End Sub
    ''' <summary>Writes the rows as tab separated text with a header line.</summary>
    Public Sub ExportToText(path As String)
      IO.File.WriteAllText(path, ToDelimitedText(Enumerable.Range(0, If(DataControl?.VisibleRowCount, 0)), vbTab, True))
    End Sub
    Public Sub ExportToPdf(path As String)
      Link().ExportToPdf(path)
    End Sub
    Public Sub ExportToRtf(path As String)
      Link().ExportToRtf(path)
    End Sub
    Public Sub ExportToXps(path As String)
      Link().ExportToXps(path)
    End Sub
    Public Sub Print()
      Link().Print()
    End Sub

    ''' <summary>Shows the hidden columns in a window; choosing one makes it visible again.</summary>
    Public Sub ShowColumnChooser()
      If DataControl Is Nothing Then Return
      Dim list As New ListBox With {.ItemsSource = DataControl.ColumnsCore.Where(Function(c) Not c.Visible AndAlso c.ShowInColumnChooser).ToList(), .DisplayMemberPath = "HeaderCaption"}
      Dim w As New Window With {.Content = list, .Width = 250, .Height = 300, .Owner = Window.GetWindow(Me), .WindowStyle = WindowStyle.ToolWindow}
      AddHandler list.MouseDoubleClick, Sub()
                                          Dim c = TryCast(list.SelectedItem, ColumnBase)
                                          If c IsNot Nothing Then
                                            c.Visible = True
                                            list.ItemsSource = DataControl.ColumnsCore.Where(Function(x) Not x.Visible AndAlso x.ShowInColumnChooser).ToList()
                                          End If
                                        End Sub
      w.Show()
    End Sub
  End Class

  Public Class GridDataViewBase
    Inherits DataViewBase
    Public Shared ReadOnly ShowGroupPanelProperty As DependencyProperty = Reg("ShowGroupPanel", GetType(Boolean), GetType(GridDataViewBase), True)
    Public Shared ReadOnly AllowGroupingProperty As DependencyProperty = Reg("AllowGrouping", GetType(Boolean), GetType(GridDataViewBase), True)
    Public Property ShowGroupPanel As Boolean
      Get
        Return GetValue(ShowGroupPanelProperty)
      End Get
      Set(value As Boolean)
        SetValue(ShowGroupPanelProperty, value)
      End Set
    End Property
    Public Property AllowGrouping As Boolean
      Get
        Return GetValue(AllowGroupingProperty)
      End Get
      Set(value As Boolean)
        SetValue(AllowGroupingProperty, value)
      End Set
    End Property
    Public ReadOnly Property Columns As GridColumnCollection
      Get
        Return If(Grid?.Columns, New GridColumnCollection)
      End Get
    End Property
    ''' <summary>The hidden columns, offered by the column chooser.</summary>
    Public ReadOnly Property ColumnChooserColumns As IList(Of ColumnBase)
      Get
        If DataControl Is Nothing Then Return New List(Of ColumnBase)
        Return DataControl.ColumnsCore.Where(Function(c) Not c.Visible AndAlso c.ShowInColumnChooser).ToList()
      End Get
    End Property
    ''' <summary>The selected rows' cells of the visible columns.</summary>
    Public Function GetSelectedCells() As IList(Of GridCell)
      Dim dc = Grid
      If dc Is Nothing Then Return New List(Of GridCell)
      Dim cols = dc.Columns.Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex).ToList()
      Return dc.GetSelectedRowHandles().SelectMany(Function(h) cols.Select(Function(c) New GridCell(h, c))).ToList()
    End Function
  End Class

  ''' <summary>The table (rows and columns) view of a grid.</summary>
  Public Class TableView
    Inherits GridDataViewBase
    Implements ITableView

    Public Shared ReadOnly ShowAutoFilterRowProperty As DependencyProperty = Reg("ShowAutoFilterRow", GetType(Boolean), GetType(TableView))
    Public Shared ReadOnly AutoWidthProperty As DependencyProperty = Reg("AutoWidth", GetType(Boolean), GetType(TableView))
    Public Shared ReadOnly AllowGroupSummaryCascadeUpdateProperty As DependencyProperty = Reg("AllowGroupSummaryCascadeUpdate", GetType(Boolean), GetType(TableView))
    Public Shared ReadOnly AllowConditionalFormattingMenuProperty As DependencyProperty = Reg("AllowConditionalFormattingMenu", GetType(Boolean), GetType(TableView))
    Public Shared ReadOnly AllowFixedColumnMenuProperty As DependencyProperty = Reg("AllowFixedColumnMenu", GetType(Boolean), GetType(TableView))
    Public Shared ReadOnly VerticalScrollbarVisibilityProperty As DependencyProperty = Reg("VerticalScrollbarVisibility", GetType(ScrollBarVisibility), GetType(TableView), ScrollBarVisibility.Auto)
    Public Shared ReadOnly RowDoubleClickCommandProperty As DependencyProperty = Reg("RowDoubleClickCommand", GetType(ICommand), GetType(TableView))
    Public Shared ReadOnly RowDoubleClickEvent As RoutedEvent = EventManager.RegisterRoutedEvent("RowDoubleClick", RoutingStrategy.Direct, GetType(RowDoubleClickEventHandler), GetType(TableView))

    Public Custom Event RowDoubleClick As RowDoubleClickEventHandler
      AddHandler(value As RowDoubleClickEventHandler)
        [AddHandler](RowDoubleClickEvent, value)
      End AddHandler
      RemoveHandler(value As RowDoubleClickEventHandler)
        [RemoveHandler](RowDoubleClickEvent, value)
      End RemoveHandler
      RaiseEvent(sender As Object, e As RowDoubleClickEventArgs)
        DirectCast(sender, UIElement).RaiseEvent(e)
      End RaiseEvent
    End Event

    Public Property ShowAutoFilterRow As Boolean Implements ITableView.ShowAutoFilterRow
      Get
        Return GetValue(ShowAutoFilterRowProperty)
      End Get
      Set(value As Boolean)
        SetValue(ShowAutoFilterRowProperty, value)
      End Set
    End Property
    Public Property AutoWidth As Boolean
      Get
        Return GetValue(AutoWidthProperty)
      End Get
      Set(value As Boolean)
        SetValue(AutoWidthProperty, value)
      End Set
    End Property
    Public Property RowDoubleClickCommand As ICommand
      Get
        Return GetValue(RowDoubleClickCommandProperty)
      End Get
      Set(value As ICommand)
        SetValue(RowDoubleClickCommandProperty, value)
      End Set
    End Property
    Public Property AllowAutoWidth As Boolean
    Public Property FixedLeftColumnWidth As Double
    Public Property BestFitMaxRowCount As Integer = -1
    Public Property ShowSearchControl As Boolean
    Public ReadOnly Property SortInfo As GridSortInfoCollection
      Get
        Return If(Grid?.SortInfo, New GridSortInfoCollection)
      End Get
    End Property

    Private Property ITableView_DataControl As DataControlBase Implements ITableView.DataControl
      Get
        Return DataControl
      End Get
      Set(value As DataControlBase)
      End Set
    End Property
    Private Property ITableView_ShowGroupPanel As Boolean Implements ITableView.ShowGroupPanel
      Get
        Return ShowGroupPanel
      End Get
      Set(value As Boolean)
        ShowGroupPanel = value
      End Set
    End Property
    Private Property ITableView_ShowTotalSummary As Boolean Implements ITableView.ShowTotalSummary
      Get
        Return ShowTotalSummary
      End Get
      Set(value As Boolean)
        ShowTotalSummary = value
      End Set
    End Property
    Private Property ITableView_AllowEditing As Boolean Implements ITableView.AllowEditing
      Get
        Return AllowEditing
      End Get
      Set(value As Boolean)
        AllowEditing = value
      End Set
    End Property
    Private Property ITableView_FocusedRowHandle As Integer Implements ITableView.FocusedRowHandle
      Get
        Return FocusedRowHandle
      End Get
      Set(value As Integer)
        FocusedRowHandle = value
      End Set
    End Property
    Private ReadOnly Property ITableView_FormatConditions As ObservableCollection(Of FormatCondition) Implements ITableView.FormatConditions
      Get
        Return FormatConditions
      End Get
    End Property
    Private Sub ITableView_BestFitColumns() Implements ITableView.BestFitColumns
      BestFitColumns()
    End Sub

    ''' <summary>Raises RowDoubleClick for a row and runs RowDoubleClickCommand with its RowClickArgs.</summary>
    Public Sub OnRowDoubleClick(rowHandle As Integer, button As MouseButton)
      Dim row = DataControl?.GetRow(rowHandle)
      ' HitInfo is always Nothing in the event raised here. In DevExpress, it describes the
      ' element that was double-clicked.
      Me.[RaiseEvent](New RowDoubleClickEventArgs(Nothing, button, rowHandle, row) With {.RoutedEvent = RowDoubleClickEvent, .Source = Me})
      Dim cmd = RowDoubleClickCommand
      Dim args As New DevExpress.Mvvm.Xpf.RowClickArgs(row)
      If cmd IsNot Nothing AndAlso cmd.CanExecute(args) Then cmd.Execute(args)
    End Sub

    ''' <summary>A click on a column header (from the presented grid).</summary>
    Public Sub ClickColumnHeader(column As ColumnBase, isShift As Boolean, isCtrl As Boolean)
      OnColumnHeaderClick(column, isShift, isCtrl)
    End Sub

    ''' <summary>A header click sorts by the column (Shift adds to the sort, Ctrl clears it).</summary>
    Protected Overridable Sub OnColumnHeaderClick(column As ColumnBase, isShift As Boolean, isCtrl As Boolean)
      ' This stub does not check the column's AllowSorting before changing the sort. In
      ' DevExpress, AllowSorting set to False stops header clicks from sorting that column.
      If DataControl Is Nothing Then Return
      Dim info = SortInfo
      Dim existing = info.FirstOrDefault(Function(x) String.Equals(x.FieldName, column.FieldName, StringComparison.OrdinalIgnoreCase))
      If isCtrl Then
        If existing IsNot Nothing Then info.Remove(existing)
        Return
      End If
      Dim newOrder = If(existing IsNot Nothing AndAlso existing.SortOrder = ColumnSortOrder.Ascending, ColumnSortOrder.Descending, ColumnSortOrder.Ascending)
      If Not isShift Then info.Clear()
      If existing IsNot Nothing Then info.Remove(existing)
      info.Add(New GridSortInfo(column.FieldName, newOrder))
    End Sub

    ''' <summary>Moves a column to a new visible index (between headers, group panel and column chooser).</summary>
    Protected Overridable Sub HandleGroupMoveAction(source As ColumnBase, newVisibleIndex As Integer, moveFrom As HeaderPresenterType, moveTo As HeaderPresenterType, Optional mergeGroupPosition As MergeGroupPosition = MergeGroupPosition.None)
      Select Case moveTo
        Case HeaderPresenterType.ColumnChooser
          source.Visible = False
        Case HeaderPresenterType.GroupPanel
          If TypeOf source Is GridColumnBase Then DirectCast(source, GridColumnBase).GroupIndex = newVisibleIndex
        Case Else
          source.Visible = True
          source.VisibleIndex = newVisibleIndex
          If TypeOf source Is GridColumnBase AndAlso moveFrom = HeaderPresenterType.GroupPanel Then DirectCast(source, GridColumnBase).GroupIndex = -1
      End Select
    End Sub

    Protected Overridable Function CreateEmptyDropTarget() As DevExpress.Xpf.Core.IDropTarget
      Return Nothing
    End Function

    ''' <summary>Asked before the view copies to the clipboard; True when the copy was handled.</summary>
    Protected Overridable Function RaiseCopyingToClipboard(e As CopyingToClipboardEventArgsBase) As Boolean
      ' This stub raises no CopyingToClipboard event and always reports the copy as unhandled.
      ' DevExpress raises the event so handlers can take over the copy.
      Return False
    End Function

    ''' <summary>The display text of a cell by visible column index.</summary>
    Public Function GetRowCellDisplayText(rowHandle As Integer, visibleColumnIndex As Integer) As String
      Dim cols = DataControl.ColumnsCore.Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex).ToList()
      If visibleColumnIndex < 0 OrElse visibleColumnIndex >= cols.Count Then Return String.Empty
      Return DataControl.GetCellDisplayText(rowHandle, cols(visibleColumnIndex))
    End Function
  End Class

  Public Class CardView
    Inherits GridDataViewBase
    ''' <summary>The rows shown as cards.</summary>
    Public ReadOnly Property MasterRootRowsContainer As RowsContainer
      Get
        Dim dc = DataControl
        Dim items As New List(Of Object)
        If dc IsNot Nothing Then
          For h = 0 To dc.VisibleRowCount - 1
            items.Add(dc.GetRow(h))
          Next
        End If
        Return New RowsContainer(items)
      End Get
    End Property
  End Class
  Public Class RowsContainer
    Public Sub New(items As IList(Of Object))
      Me.Items = items
    End Sub
    Public ReadOnly Property Items As IList(Of Object)
  End Class

  Public Class TreeListView
    Inherits GridDataViewBase
    ''' <summary>The node of a row (the row's item here).</summary>
    Public Function GetNodeByRowHandle(rowHandle As Integer) As TreeListNode
      ' Here a new node is created on every call, holding just the row's item, and its Nodes list
      ' stays empty. DevExpress returns the tree list's own node, with its child nodes.
      Dim row = DataControl?.GetRow(rowHandle)
      Return If(row Is Nothing, Nothing, New TreeListNode(row, rowHandle))
    End Function
    Public Function GetNodeValue(node As TreeListNode, column As ColumnBase) As Object
      Return DataControlBase.ReadField(node?.Content, column?.FieldName)
    End Function
    Public Shadows Function GetSelectedCells() As IList(Of TreeListCell)
      Dim dc = DataControl
      If dc Is Nothing Then Return New List(Of TreeListCell)
      Dim cols = dc.ColumnsCore.OfType(Of TreeListColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex).ToList()
      Return dc.GetSelectedRowHandles().SelectMany(Function(h) cols.Select(Function(c) New TreeListCell(h, c))).ToList()
    End Function
    ''' <summary>
    ''' This stub stores KeyFieldName and ParentFieldName but never builds a hierarchy from them, so
    ''' tree list rows remain one flat list. DevExpress links each row under its parent by these
    ''' fields.
    ''' </summary>
    Public Property KeyFieldName As String
    Public Property ParentFieldName As String
    ''' <summary>
    ''' CustomUnboundColumnData and CustomColumnSort are declared on the tree list view but never
    ''' raised in this stub. DevExpress raises them to supply unbound values and custom sort
    ''' results.
    ''' </summary>
    Public Event CustomUnboundColumnData As EventHandler(Of TreeList.TreeListUnboundColumnDataEventArgs)
    Public Event CustomColumnSort As EventHandler(Of TreeList.TreeListCustomColumnSortEventArgs)
    Public Shared ReadOnly RowDoubleClickEvent As RoutedEvent = TableView.RowDoubleClickEvent.AddOwner(GetType(TreeListView))
    Public Custom Event RowDoubleClick As RowDoubleClickEventHandler
      AddHandler(value As RowDoubleClickEventHandler)
        [AddHandler](RowDoubleClickEvent, value)
      End AddHandler
      RemoveHandler(value As RowDoubleClickEventHandler)
        [RemoveHandler](RowDoubleClickEvent, value)
      End RemoveHandler
      RaiseEvent(sender As Object, e As RowDoubleClickEventArgs)
        DirectCast(sender, UIElement).RaiseEvent(e)
      End RaiseEvent
    End Event
    Public ReadOnly Property TreeList As TreeListControl
      Get
        Return TryCast(DataControl, TreeListControl)
      End Get
    End Property
  End Class

  Public Class TreeListNode
    Public Sub New(content As Object, rowHandle As Integer)
      Me.Content = content
      Me.RowHandle = rowHandle
    End Sub
    Public ReadOnly Property Content As Object
    Public ReadOnly Property RowHandle As Integer
    Public ReadOnly Property Nodes As New List(Of TreeListNode)
    Public Property IsExpanded As Boolean
  End Class

  ''' <summary>Routed commands of the grid's export buttons; a grid handles them by exporting through its view.</summary>
  Public NotInheritable Class GridCommand
    Public Shared ReadOnly Property ExportToClipboard As New RoutedUICommand("Copy", "ExportToClipboard", GetType(GridCommand))
    Public Shared ReadOnly Property ExportToXls As New RoutedUICommand("Export to XLS", "ExportToXls", GetType(GridCommand))
    Public Shared ReadOnly Property ExportToXlsx As New RoutedUICommand("Export to XLSX", "ExportToXlsx", GetType(GridCommand))
    Public Shared ReadOnly Property ExportToHtml As New RoutedUICommand("Export to HTML", "ExportToHtml", GetType(GridCommand))
    Public Shared ReadOnly Property ExportToCsv As New RoutedUICommand("Export to CSV", "ExportToCsv", GetType(GridCommand))
    Public Shared ReadOnly Property ExportToPdf As New RoutedUICommand("Export to PDF", "ExportToPdf", GetType(GridCommand))
    Public Shared ReadOnly Property ExportToImage As New RoutedUICommand("Export to image", "ExportToImage", GetType(GridCommand))
  End Class

  ''' <summary>Shows a summary of the selected cells (a view behavior; keeps the view it is attached to).</summary>
  Public Class GridSelectionSummaryService
    Inherits Freezable
    Protected Overrides Function CreateInstanceCore() As Freezable
      Return New GridSelectionSummaryService()
    End Function
  End Class

  Public Class GridColumnHeader
    Inherits ContentControl
  End Class

  ''' <summary>The element that shows a cell's value (its Style is the cell style).</summary>
  Public Class LightweightCellEditorBase
    Inherits Control
  End Class
  Public Class LightweightCellEditor
    Inherits LightweightCellEditorBase
  End Class
  Public Class BaseGridColumnHeader
    Inherits GridColumnHeader
  End Class
  Public Class ColumnHeaderDockPanel
    Inherits DockPanel
  End Class
  Public Class DragIndicatorPanel
    Inherits Panel
  End Class

End Namespace

Namespace DevExpress.Xpf.Grid.TreeList
  Public Class TreeListCustomColumnSortEventArgs
    Inherits EventArgs
    Public Sub New(column As ColumnBase, value1 As Object, value2 As Object, sortOrder As ColumnSortOrder)
      Me.Column = column
      Me.Value1 = value1
      Me.Value2 = value2
      Me.SortOrder = sortOrder
    End Sub
    Public ReadOnly Property Column As ColumnBase
    Public ReadOnly Property Value1 As Object
    Public ReadOnly Property Value2 As Object
    Public ReadOnly Property SortOrder As ColumnSortOrder
    Public Property Result As Integer
    Public Property Handled As Boolean
  End Class
  Public Class TreeListUnboundColumnDataEventArgs
    Inherits EventArgs
    Public Sub New(column As ColumnBase, node As Object, isGetData As Boolean)
      Me.Column = column
      Me.Node = node
      Me.IsGetData = isGetData
    End Sub
    Public ReadOnly Property Column As ColumnBase
    Public ReadOnly Property Node As Object
    Public ReadOnly Property IsGetData As Boolean
    Public Property Value As Object
  End Class
End Namespace

Namespace DevExpress.Xpf.Core.Serialization
  Public Class AllowPropertyEventArgs
    Inherits RoutedEventArgs
    Public Sub New(routedEvent As RoutedEvent, source As Object, propertyName As String, owner As Object)
      MyBase.New(routedEvent, source)
      Me.Property = New SerializedProperty(propertyName)
      Me.Owner = owner
      Me.Allow = True
    End Sub
    Public ReadOnly Property [Property] As SerializedProperty
    Public ReadOnly Property Owner As Object
    Public Property Allow As Boolean
  End Class
  Public Class SerializedProperty
    Public Sub New(name As String)
      Me.Name = name
    End Sub
    Public ReadOnly Property Name As String
  End Class
  Public Delegate Sub AllowPropertyEventHandler(sender As Object, e As AllowPropertyEventArgs)
  Public NotInheritable Class DXSerializer
    Public Shared ReadOnly AllowPropertyEvent As RoutedEvent = EventManager.RegisterRoutedEvent("AllowProperty", RoutingStrategy.Direct, GetType(AllowPropertyEventHandler), GetType(DXSerializer))
  End Class
End Namespace

Namespace DevExpress.Xpf.Grid.Themes
  Public Enum GridRowThemeKeys
    LightweightCellStyle
    CellStyle
  End Enum
  ''' <summary>Resource key of a grid row theme resource (the generic theme of this assembly holds LightweightCellStyle).</summary>
  Public Class GridRowThemeKeyExtension
    Inherits DevExpress.Xpf.Core.ThemeKeyExtensionBase(Of GridRowThemeKeys)
  End Class
End Namespace

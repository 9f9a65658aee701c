' A WPF user control where the user picks sort columns, each with a direction, and optionally
' grouping columns, from a set of available columns. Three bound inputs (AvailableColumns,
' SelectedOrderColumns and SelectedGroupColumns) are rebuilt into three internal observable lists,
' which the XAML lists read through read-only dependency properties: the available items, the
' sorted items and the group items. When the user edits the sorted or group list, a fresh list is
' built and assigned back to SelectedOrderColumns or SelectedGroupColumns. During a rebuild,
' _IsCalculatingUsedColumns stops that write-back. While the control writes a selection itself,
' the two _IsChanging flags stop a rebuild.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports ValmeZo
Imports ValmeZo.Model
Imports Sydadex.Sql

Namespace Reports
''' <summary>
''' Lógica de interacción para ControlOrdenacionConsulta.xaml
''' </summary>
Partial Public Class ControlOrdenacionConsulta
    Implements IExchangeListsControl(Of ControlOrdenacionConsulta.ControlSortItem)
    Implements ISortableListControl(Of NameWithIcon)

    ''' <summary>
    ''' AvailableColumns is the master set, so changing it reruns both rebuilds.
    ''' </summary>
    Public Shared ReadOnly AvailableColumnsProperty As DependencyProperty = _
        DependencyProperty.Register("AvailableColumns", GetType(IEnumerable(Of NameWithIcon)), GetType(ControlOrdenacionConsulta), New FrameworkPropertyMetadata(AddressOf OnAvailableColumnsPropertyChanged))

    Public Property AvailableColumns As IEnumerable(Of NameWithIcon)
        Get
            Return DirectCast(GetValue(AvailableColumnsProperty), IEnumerable(Of NameWithIcon))
        End Get
        Set(value As IEnumerable(Of NameWithIcon))
            SetValue(AvailableColumnsProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' A selected name that is missing from the new available set is dropped only from the display.
    ''' The selected properties are not written, because the rebuilds suppress write-back.
    ''' </summary>
    Private Shared Sub OnAvailableColumnsPropertyChanged(control As ControlOrdenacionConsulta, e As DependencyPropertyChangedEventArgs)
        control.CalculateUsedOrderColumns()
        control.CalculateUsedGroupColumns()
    End Sub

#Region "IExchangeListsControl(Of ControlSortItem)"

    ''' <summary>
    ''' The key stays private, so only this class can replace the available-items collection.
    ''' Outside code can only read it through AvailableColumnsCollectionProperty.
    ''' </summary>
    Private Shared ReadOnly AvailableColumnsCollectionPropertyKey As DependencyPropertyKey = _
        DependencyProperty.RegisterReadOnly("AvailableColumnsCollection", GetType(ObservableCollection(Of ControlSortItem)), GetType(ControlOrdenacionConsulta), New FrameworkPropertyMetadata())
    Public Shared ReadOnly AvailableColumnsCollectionProperty As DependencyProperty = _
        AvailableColumnsCollectionPropertyKey.DependencyProperty

    ''' <summary>
    ''' This is the exchange-lists helper's DataSource. CalculateUsedOrderColumns assigns a new
    ''' collection here each time rather than editing it, so the binding sees a property change.
    ''' </summary>
    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Property FuenteDatos As ObservableCollection(Of ControlSortItem) Implements IExchangeListsControl(Of ControlSortItem).DataSource
        Get
            Return DirectCast(GetValue(AvailableColumnsCollectionProperty), ObservableCollection(Of ControlSortItem))
        End Get
        Set(value As ObservableCollection(Of ControlSortItem))
            SetValue(AvailableColumnsCollectionPropertyKey, value)
        End Set
    End Property

#End Region

#Region "SelectedOrderColumns"

    Public Shared ReadOnly SelectedOrderColumnsProperty As DependencyProperty = _
        DependencyProperty.Register("SelectedOrderColumns", GetType(IEnumerable(Of IColumnOrder)), GetType(ControlOrdenacionConsulta), New FrameworkPropertyMetadata(AddressOf OnSelectedOrderColumnsPropertyChanged))

    Public Property SelectedOrderColumns As IEnumerable(Of IColumnOrder)
        Get
            Return DirectCast(GetValue(SelectedOrderColumnsProperty), IEnumerable(Of IColumnOrder))
        End Get
        Set(value As IEnumerable(Of IColumnOrder))
            SetValue(SelectedOrderColumnsProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The flag is set only while OnUsedOrderColumnsCollectionChanged assigns this property.
    ''' Rebuilding at that moment would swap the items the user is editing for new ControlSortItem
    ''' objects.
    ''' </summary>
    Private Shared Sub OnSelectedOrderColumnsPropertyChanged(control As ControlOrdenacionConsulta, e As DependencyPropertyChangedEventArgs)
        If Not control._IsChangingSelectedOrderColumns Then control.CalculateUsedOrderColumns()
    End Sub

#End Region

#Region "SelectedGroupColumns"

    Public Shared ReadOnly SelectedGroupColumnsProperty As DependencyProperty = _
        DependencyProperty.Register("SelectedGroupColumns", GetType(IEnumerable(Of String)), GetType(ControlOrdenacionConsulta), New FrameworkPropertyMetadata(AddressOf OnSelectedGroupColumnsPropertyChanged))

    Public Property SelectedGroupColumns As IEnumerable(Of String)
        Get
            Return DirectCast(GetValue(SelectedGroupColumnsProperty), IEnumerable(Of String))
        End Get
        Set(value As IEnumerable(Of String))
            SetValue(SelectedGroupColumnsProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' This follows the same rule as the order callback: a value written by
    ''' OnUsedGroupColumnsCollectionChanged must not rebuild the group list it came from.
    ''' </summary>
    Private Shared Sub OnSelectedGroupColumnsPropertyChanged(control As ControlOrdenacionConsulta, e As DependencyPropertyChangedEventArgs)
        If Not control._IsChangingSelectedGroupColumns Then control.CalculateUsedGroupColumns()
    End Sub

#End Region

#Region "UsedOrderColumns"
    ''' <summary>
    ''' Columnas ordenadas.
    ''' </summary>
    Private Shared ReadOnly UsedOrderColumnsPropertyKey As DependencyPropertyKey = _
        DependencyProperty.RegisterReadOnly("UsedOrderColumns", GetType(ObservableCollection(Of ControlSortItem)), GetType(ControlOrdenacionConsulta), New FrameworkPropertyMetadata(AddressOf OnUsedOrderColumnsPropertyChanged))
    Public Shared ReadOnly UsedOrderColumnsProperty As DependencyProperty = _
        UsedOrderColumnsPropertyKey.DependencyProperty


    Private Property UsedOrderColumns As ObservableCollection(Of ControlSortItem) Implements ISortableListControl(Of ControlSortItem).DataTarget
        Get
            Return DirectCast(GetValue(UsedOrderColumnsProperty), ObservableCollection(Of ControlSortItem))
        End Get
        Set(value As ObservableCollection(Of ControlSortItem))
            SetValue(UsedOrderColumnsPropertyKey, value)
        End Set
    End Property

    ''' <summary>
    ''' The new collection is mirrored into the _UsedOrderColumns field, so the rebuild and the
    ''' handlers work on the same instance the property exposes.
    ''' </summary>
    Private Shared Sub OnUsedOrderColumnsPropertyChanged(control As ControlOrdenacionConsulta, e As DependencyPropertyChangedEventArgs)
#Disable Warning BC42016 ' La conversión de "Object" en "ObservableCollection(Of ControlSortItem)" es implícita.
        control._UsedOrderColumns = e.NewValue
#Enable Warning BC42016 ' La conversión de "Object" en "ObservableCollection(Of ControlSortItem)" es implícita.
    End Sub

#End Region

#Region "UsedGroupColumns"
    Private Shared ReadOnly UsedGroupColumnsPropertyKey As DependencyPropertyKey = _
        DependencyProperty.RegisterReadOnly("UsedGroupColumns", GetType(ObservableCollection(Of NameWithIcon)), GetType(ControlOrdenacionConsulta), New FrameworkPropertyMetadata(AddressOf OnUsedGroupColumnsPropertyChanged))
    Public Shared ReadOnly UsedGroupColumnsProperty As DependencyProperty = _
        UsedGroupColumnsPropertyKey.DependencyProperty

    Private Property UsedGroupColumns As ObservableCollection(Of NameWithIcon) Implements ISortableListControl(Of NameWithIcon).DataTarget
        Get
            Return DirectCast(GetValue(UsedGroupColumnsProperty), ObservableCollection(Of NameWithIcon))
        End Get
        Set(value As ObservableCollection(Of NameWithIcon))
            SetValue(UsedGroupColumnsPropertyKey, value)
        End Set
    End Property

    Private Shared Sub OnUsedGroupColumnsPropertyChanged(control As ControlOrdenacionConsulta, e As DependencyPropertyChangedEventArgs)
#Disable Warning BC42016 ' La conversión de "Object" en "ObservableCollection(Of NameWithIcon)" es implícita.
        ' The group collection is mirrored into _UsedGroupColumns, which
        ' CalculateUsedGroupColumns, OnListGroupDrop and RemoveGroups all edit.
        control._UsedGroupColumns = e.NewValue
#Enable Warning BC42016 ' La conversión de "Object" en "ObservableCollection(Of NameWithIcon)" es implícita.
    End Sub


#End Region

#Region "ShowGroupList"

    ''' <summary>
    ''' This defaults to False.
    ''' </summary>
    Public Shared ReadOnly ShowGroupListProperty As DependencyProperty = _
        DependencyProperty.Register("ShowGroupList", GetType(Boolean), GetType(ControlOrdenacionConsulta), New FrameworkPropertyMetadata(False))

    Public Property ShowGroupList As Boolean
        Get
            Return CBool(GetValue(ShowGroupListProperty))
        End Get
        Set(value As Boolean)
            SetValue(ShowGroupListProperty, value)
        End Set
    End Property

#End Region

#Region "Comandos"

    Public Property ToggleOrderModeCommand As New Comando(AddressOf ToggleItemOrderMode)

    ''' <summary>
    ''' The item is flipped, and then the first IColumnOrder whose ColumnName EsEquivalente the
    ''' item's name is changed in place. Because no new list is assigned, no rebuild happens. For
    ''' example, if "Fecha" goes from Asc to Desc, the existing entry for "Fecha" becomes Desc.
    ''' </summary>
    Private Sub ToggleItemOrderMode(item As ControlSortItem)
        item.ToggleOrderMode()
        Dim colOrder = SelectedOrderColumns.FirstOrDefault(Function(o) o.ColumnName.EsEquivalente(item.Name))
        If colOrder IsNot Nothing Then colOrder.OrderMode = item.OrderMode
    End Sub


#End Region

#Region "ControlSortItem"

    ''' <summary>
    ''' This wraps a NameWithIcon with a mutable direction. The direction raises PropertyChanged, so
    ''' bound views update when it is toggled.
    ''' </summary>
    Friend Class ControlSortItem
        Inherits NotifyPropertyChanged

        ''' <summary>
        ''' New items start as Asc. That includes every item placed in the available list.
        ''' </summary>
        Private _OrderMode As OrderMode = OrderMode.Asc

        Public ReadOnly Property Name As String
        Public ReadOnly Property Icon As ImageSource
        Public Property OrderMode As OrderMode
            Get
                Return _OrderMode
            End Get
            Set(value As OrderMode)
                _OrderMode = value
                RaisePropertyChanged(NameOf(OrderMode))
            End Set
        End Property
        Public ReadOnly Property NameIcon As NameWithIcon

        ''' <summary>
        ''' Name and Icon are copied out, and the original NameWithIcon is kept so that
        ''' OnListGroupDrop can add it to the group list.
        ''' </summary>
        Public Sub New(nameIcon As NameWithIcon)
            _NameIcon = nameIcon
            Name = nameIcon.Name
            Icon = nameIcon.Icon
        End Sub

        Public Sub ToggleOrderMode()
            ' Asc becomes Desc, and any other value becomes Asc.
            OrderMode = If(OrderMode = OrderMode.Asc, OrderMode.Desc, OrderMode.Asc)
        End Sub

        ''' <summary>
        ''' This returns a snapshot, so later toggles of this item do not change the returned
        ''' object.
        ''' </summary>
        Public Function CreateColumnOrder() As IColumnOrder
            Return New ColumnOrder() With {.ColumnName = Name, .OrderMode = OrderMode}
        End Function

    End Class

#End Region

#Region "Listas"

    ''' <summary>
    ''' These flags are set only while the control itself assigns SelectedGroupColumns or
    ''' SelectedOrderColumns.
    ''' </summary>
    Private _IsChangingSelectedGroupColumns As Boolean
    Private _IsChangingSelectedOrderColumns As Boolean

    Private WithEvents _UsedGroupColumns As ObservableCollection(Of NameWithIcon)
    Private WithEvents _UsedOrderColumns As ObservableCollection(Of ControlSortItem)

    Private ReadOnly ExchangeLists As ExchangeListsHelper(Of ControlSortItem)
    Private ReadOnly SortableGroup As SortableListHelper(Of NameWithIcon)

    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Assigning these properties runs their change callbacks, which fill _UsedOrderColumns and
        ' _UsedGroupColumns. The AddHandler calls below depend on those fields having been filled.
        UsedOrderColumns = New ObservableCollection(Of ControlSortItem)
        UsedGroupColumns = New ObservableCollection(Of NameWithIcon)
        ExchangeLists = New ExchangeListsHelper(Of ControlSortItem)(Me, listDisponibles, listOrdenadas)
        SortableGroup = New SortableListHelper(Of NameWithIcon)(Me, listGroup)
        AddHandler _UsedGroupColumns.CollectionChanged, AddressOf OnUsedGroupColumnsCollectionChanged
        AddHandler _UsedOrderColumns.CollectionChanged, AddressOf OnUsedOrderColumnsCollectionChanged
        ' Dropping onto the group list copies columns into it rather than moving them.
        AddHandler listGroup.Drop, AddressOf OnListGroupDrop
    End Sub

    ''' <summary>
    ''' The command parameter is expected to be the group list's selected items, as an IList.
    ''' </summary>
    Public ReadOnly Property RemoveGroupCommand As New Comando(AddressOf RemoveGroups)

#End Region

#Region "Cálculo de las listas"

    ''' <summary>
    ''' Set while the lists are rebuilt from the selected properties, so their CollectionChanged
    ''' handlers do not write the half-built lists back.
    ''' </summary>
    Private _IsCalculatingUsedColumns As Boolean

    ''' <summary>
    ''' Rebuilds the sorted list from SelectedOrderColumns (the columns among AvailableColumns,
    ''' each with its order mode) and the available list from the columns left.
    ''' </summary>
    Private Sub CalculateUsedOrderColumns()
        _IsCalculatingUsedColumns = True
        Try
            ' A Nothing input is treated as empty, so a control without columns shows empty lists.
            Dim available = AvailableColumns.EmptyIfNull.ToList
            ' Without the flag, this Clear and every Add below would write a partial list back to
            ' SelectedOrderColumns.
            _UsedOrderColumns.Clear()
            ' The order of SelectedOrderColumns is kept. For example, with A, B and C available
            ' and a selection of C Desc and X Asc, the sorted list is [C Desc] and the available
            ' list is [A Asc, B Asc].
            For Each colOrder In SelectedOrderColumns.EmptyIfNull
                Dim nameIcon = available.FirstOrDefault(Function(c) c.Name.EsEquivalente(colOrder.ColumnName))
                If nameIcon IsNot Nothing Then _UsedOrderColumns.Add(New ControlSortItem(nameIcon) With {.OrderMode = colOrder.OrderMode})
            Next
            ' Columns already in the sorted list are left out, so a name is never shown in both
            ' lists.
            FuenteDatos = New ObservableCollection(Of ControlSortItem)(available.Where(Function(c) Not _UsedOrderColumns.Any(Function(u) u.Name.EsEquivalente(c.Name))).Select(Function(c) New ControlSortItem(c)))
        Finally
            ' Finally clears the flag even if the rebuild throws, so write-back keeps working
            ' afterwards.
            _IsCalculatingUsedColumns = False
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the group list from SelectedGroupColumns, the names found among AvailableColumns.
    ''' </summary>
    Private Sub CalculateUsedGroupColumns()
        _IsCalculatingUsedColumns = True
        Try
            Dim available = AvailableColumns.EmptyIfNull.ToList
            _UsedGroupColumns.Clear()
            ' Names are kept in order and without deduplication here, so a name selected twice
            ' appears twice.
            For Each groupName As String In SelectedGroupColumns.EmptyIfNull
                Dim nameIcon = available.FirstOrDefault(Function(c) c.Name.EsEquivalente(groupName))
                If nameIcon IsNot Nothing Then _UsedGroupColumns.Add(nameIcon)
            Next
        Finally
            _IsCalculatingUsedColumns = False
        End Try
    End Sub

    ''' <summary>
    ''' A change made in the sorted list by the user is written to SelectedOrderColumns.
    ''' </summary>
    Private Sub OnUsedOrderColumnsCollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        ' The list is being rebuilt from the properties, so there is nothing to write back.
        If _IsCalculatingUsedColumns Then Exit Sub
        _IsChangingSelectedOrderColumns = True
        Try
            ' A new list is assigned on every change, so the property always sees a new value. The
            ' flag stops its callback from rebuilding the list.
            SelectedOrderColumns = _UsedOrderColumns.Select(Function(item) item.CreateColumnOrder()).ToList
        Finally
            _IsChangingSelectedOrderColumns = False
        End Try
    End Sub

    ''' <summary>
    ''' A change made in the group list by the user is written to SelectedGroupColumns.
    ''' </summary>
    Private Sub OnUsedGroupColumnsCollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        If _IsCalculatingUsedColumns Then Exit Sub
        _IsChangingSelectedGroupColumns = True
        Try
            ' Only names are written back. A rebuild maps them to NameWithIcon objects again
            ' through AvailableColumns.
            SelectedGroupColumns = _UsedGroupColumns.Select(Function(c) c.Name).ToList
        Finally
            _IsChangingSelectedGroupColumns = False
        End Try
    End Sub

    ''' <summary>
    ''' Columns dragged from the available or the sorted list onto the group list are added to it
    ''' at the end, once each.
    ''' </summary>
    Private Sub OnListGroupDrop(sender As Object, e As DragEventArgs)
        ' Only an IList held by DorsaVel.DragDropHelper is accepted, and anything else is ignored.
        Dim dragged = TryCast(DorsaVel.DragDropHelper.DraggingObject, IList)
        If dragged Is Nothing Then Exit Sub
        ' Only ControlSortItem entries are taken, that is, items from the available or sorted
        ' lists. ToList snapshots them before the group list is changed.
        For Each item In dragged.OfType(Of ControlSortItem)().ToList
            ' Deduplication is by equivalent name, and new names are appended at the end. Each Add
            ' writes SelectedGroupColumns back once.
            If Not _UsedGroupColumns.Any(Function(c) c.Name.EsEquivalente(item.Name)) Then _UsedGroupColumns.Add(item.NameIcon)
        Next
    End Sub

    ''' <summary>
    ''' Removes the selected columns (the group list's SelectedItems) from the group list.
    ''' </summary>
    Private Sub RemoveGroups(selected As Object)
        ' Anything that is not an IList, including Nothing, does nothing.
        Dim items = TryCast(selected, IList)
        If items Is Nothing Then Exit Sub
        ' The selection is copied first, because removing items from the bound collection can
        ' change the SelectedItems list being iterated. Each Remove writes SelectedGroupColumns
        ' back.
        For Each item In items.OfType(Of NameWithIcon)().ToList
            _UsedGroupColumns.Remove(item)
        Next
    End Sub

#End Region

End Class
End Namespace

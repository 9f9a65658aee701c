' Stand-in for DevExpress.Xpf.Docking (DevExpress WPF Dock Windows): a layout tree of groups and panels under a DockLayoutManager, no docking UI.
Imports System.Windows.Markup
Imports DevExpress.Xpf.Core.Native

Namespace DevExpress.Xpf.Docking

  Public Enum ClosedPanelsBarVisibility
    [Default]
    Auto
    Never
  End Enum
  Public Enum ClosingBehavior
    [Default]
    ImmediatelyRemove
  End Enum

  ''' <summary>An item of the layout tree.</summary>
  Public Class BaseLayoutItem
    Inherits ContentControl
    Public Shared ReadOnly CaptionProperty As DependencyProperty = Reg("Caption", GetType(Object), GetType(BaseLayoutItem))
    Public Shared ReadOnly ItemWidthProperty As DependencyProperty = Reg("ItemWidth", GetType(GridLength), GetType(BaseLayoutItem), New GridLength(1, GridUnitType.Star))
    Public Shared ReadOnly ItemHeightProperty As DependencyProperty = Reg("ItemHeight", GetType(GridLength), GetType(BaseLayoutItem), New GridLength(1, GridUnitType.Star))
    Public Property Caption As Object
      Get
        Return GetValue(CaptionProperty)
      End Get
      Set(value As Object)
        SetValue(CaptionProperty, value)
      End Set
    End Property
    Public Property ItemWidth As GridLength
      Get
        Return GetValue(ItemWidthProperty)
      End Get
      Set(value As GridLength)
        SetValue(ItemWidthProperty, value)
      End Set
    End Property
    Public Property ItemHeight As GridLength
      Get
        Return GetValue(ItemHeightProperty)
      End Get
      Set(value As GridLength)
        SetValue(ItemHeightProperty, value)
      End Set
    End Property
    ''' <summary>
    ''' AllowHide is a plain property that nothing reads in this stub, so items are never hidden,
    ''' unlike DevExpress, where it decides whether the user may hide the item.
    ''' </summary>
    Public Property AllowHide As Boolean = True
    ''' <summary>The group that holds this item.</summary>
    Public Property Parent As LayoutGroup
  End Class

  Public Class ContentItem
    Inherits BaseLayoutItem
  End Class

  Public Class LayoutPanel
    Inherits ContentItem
  End Class


  Public Class BaseLayoutItemCollection
    Inherits ObservableCollection(Of BaseLayoutItem)
    Private ReadOnly Owner As LayoutGroup
    Public Sub New(owner As LayoutGroup)
      Me.Owner = owner
    End Sub
    Protected Overrides Sub InsertItem(index As Integer, item As BaseLayoutItem)
      item.Parent = Owner
      MyBase.InsertItem(index, item)
    End Sub
    Protected Overrides Sub RemoveItem(index As Integer)
      Me(index).Parent = Nothing
      MyBase.RemoveItem(index)
    End Sub
  End Class

  ''' <summary>A group of layout items side by side (Orientation) or in tabs.</summary>
  <ContentProperty("Items")>
  Public Class LayoutGroup
    Inherits BaseLayoutItem
    Public Sub New()
      Items = New BaseLayoutItemCollection(Me)
      AddHandler Items.CollectionChanged, Sub() Arrange()
    End Sub

    ''' <summary>Lays the items out side by side (by Orientation, sized by ItemWidth/ItemHeight), or as tabs in a tabbed group.</summary>
    Protected Overridable Sub Arrange()
      If TypeOf Me Is TabbedGroup Then
        Dim tabs As New TabControl
        For Each i In Items
          Dim host As New ContentControl
          tabs.Items.Add(New TabItem With {.Header = i.Caption, .Content = host})
          DetachAndPlace(i, host)
        Next
        Content = tabs
        Return
      End If
      Dim grid As New System.Windows.Controls.Grid
      Dim n = 0
      For Each i In Items
        Dim host As New ContentControl
        If Orientation = Orientation.Horizontal Then
          grid.ColumnDefinitions.Add(New ColumnDefinition With {.Width = i.ItemWidth})
          System.Windows.Controls.Grid.SetColumn(host, n)
        Else
          grid.RowDefinitions.Add(New RowDefinition With {.Height = i.ItemHeight})
          System.Windows.Controls.Grid.SetRow(host, n)
        End If
        grid.Children.Add(host)
        DetachAndPlace(i, host)
        n += 1
      Next
      Content = grid
    End Sub

    Private Shared Sub DetachAndPlace(item As BaseLayoutItem, host As ContentControl)
      Dim oldHost = TryCast(VisualTreeHelper.GetParent(item), ContentPresenter)
      Dim owner = TryCast(oldHost?.TemplatedParent, ContentControl)
      If owner IsNot Nothing Then owner.Content = Nothing
      host.Content = item
    End Sub
    Public ReadOnly Property Items As BaseLayoutItemCollection
    Private _Orientation As Orientation = Orientation.Horizontal
    Public Property Orientation As Orientation
      Get
        Return _Orientation
      End Get
      Set(value As Orientation)
        _Orientation = value
        Arrange()
      End Set
    End Property
    Public Function Remove(item As BaseLayoutItem) As Boolean
      Return Items.Remove(item)
    End Function
    Public Sub Add(item As BaseLayoutItem)
      Items.Add(item)
    End Sub
  End Class

  Public Class TabbedGroup
    Inherits LayoutGroup
  End Class


  ''' <summary>Holds the layout tree and the active item.</summary>
  Public Class DockLayoutManager
    Inherits ContentControl
    Public Shared ReadOnly LayoutRootProperty As DependencyProperty = Reg("LayoutRoot", GetType(LayoutGroup), GetType(DockLayoutManager))
    Public Shared ReadOnly ActiveDockItemProperty As DependencyProperty = Reg("ActiveDockItem", GetType(BaseLayoutItem), GetType(DockLayoutManager))
    Public Shared ReadOnly ClosedPanelsBarVisibilityProperty As DependencyProperty = Reg("ClosedPanelsBarVisibility", GetType(ClosedPanelsBarVisibility), GetType(DockLayoutManager))
    Public Shared ReadOnly ClosingBehaviorProperty As DependencyProperty = Reg("ClosingBehavior", GetType(ClosingBehavior), GetType(DockLayoutManager))
    Public Property LayoutRoot As LayoutGroup
      Get
        Return GetValue(LayoutRootProperty)
      End Get
      Set(value As LayoutGroup)
        SetValue(LayoutRootProperty, value)
        ' Only this setter shows the root: a binding or style that sets LayoutRootProperty stores
        ' the group without displaying it, unlike DevExpress.
        Content = value
      End Set
    End Property
    Public Property ActiveDockItem As BaseLayoutItem
      Get
        Return GetValue(ActiveDockItemProperty)
      End Get
      Set(value As BaseLayoutItem)
        ' Setting ActiveDockItem only stores it in this stub; no panel is activated or focused,
        ' unlike DevExpress.
        SetValue(ActiveDockItemProperty, value)
      End Set
    End Property
    Public Property ClosedPanelsBarVisibility As ClosedPanelsBarVisibility
      Get
        Return GetValue(ClosedPanelsBarVisibilityProperty)
      End Get
      Set(value As ClosedPanelsBarVisibility)
        ' ClosedPanelsBarVisibility and ClosingBehavior are only stored in this stub, which has no
        ' close button or closed-panels bar for them to affect.
        SetValue(ClosedPanelsBarVisibilityProperty, value)
      End Set
    End Property
    Public Property ClosingBehavior As ClosingBehavior
      Get
        Return GetValue(ClosingBehaviorProperty)
      End Get
      Set(value As ClosingBehavior)
        SetValue(ClosingBehaviorProperty, value)
      End Set
    End Property
  End Class

End Namespace

Namespace DevExpress.Xpf.Docking.Base
  ''' <summary>Resolves the target group name of an item added through MVVM.</summary>
  Public Interface ILayoutAdapter
    Function Resolve(owner As DevExpress.Xpf.Docking.DockLayoutManager, item As Object) As String
  End Interface
End Namespace

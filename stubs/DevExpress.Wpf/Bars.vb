' Stand-in for DevExpress.Xpf.Bars (DevExpress WPF Bars): items, links, menus and bar managers, kept as plain data and WPF elements.
Imports System.Collections.Specialized
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup
Imports DevExpress.Xpf.Core.Native

Namespace DevExpress.Xpf.Bars

  ''' <summary>
  ''' This stub defines only Default, Large and All, while the library's RibbonItemStyles also has
  ''' SmallWithText and SmallWithoutText, which make up All together with Large.
  ''' </summary>
  Public Enum RibbonItemStyles
    [Default] = 0
    Large = 1
    All = 7
  End Enum

  Public Enum BarItemDisplayMode
    [Default]
    Content
    ContentAndGlyph
  End Enum

  Public Enum GlyphSize
    [Default]
    Small
    Large
    Custom
  End Enum

  ''' <summary>A glyph from text: a URI of an image, or the name of a vendor image (found through the image cache, a blank placeholder when not shipped).</summary>
  Public Class GlyphConverter
    Inherits TypeConverter
    Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
      Return sourceType Is GetType(String)
    End Function
    Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object) As Object
      Dim text = CStr(value).Trim()
      If text.Length = 0 Then Return Nothing
      If text.Contains("/"c) OrElse text.Contains("."c) Then Return New ImageSourceConverter().ConvertFrom(context, culture, text)
      Dim name = If(text.Contains("_"c), text, text & "_16x16")
      Return System.Windows.Media.Imaging.BitmapFrame.Create(DevExpress.Images.ImageResourceCache.Default.GetResource("images/" & name.ToLowerInvariant() & ".png"), System.Windows.Media.Imaging.BitmapCreateOptions.PreservePixelFormat, System.Windows.Media.Imaging.BitmapCacheOption.OnLoad)
    End Function
  End Class

  ''' <summary>Collection of bar items or links, with AddRange.</summary>
  Public Class BarItemCollection
    Inherits ObservableCollection(Of Object)
    Public Function FindIndex(match As Predicate(Of Object)) As Integer
      For i = 0 To Count - 1
        If match(Me(i)) Then Return i
      Next
      Return -1
    End Function
    Public Sub AddRange(items As IEnumerable)
      If items Is Nothing Then Return
      For Each i In items.Cast(Of Object).ToList()
        Add(i)
      Next
    End Sub
  End Class

  Public Class ItemClickEventArgs
    Inherits RoutedEventArgs
    Public Sub New(item As BarItem, link As BarItemLink)
      Me.Item = item
      Me.Link = link
    End Sub
    Public ReadOnly Property Item As BarItem
    Public ReadOnly Property Link As BarItemLink
  End Class

  Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

  ''' <summary>An item or link of a bar or menu.</summary>
  Public Interface IBarItem
  End Interface

  ''' <summary>A command item of a bar, menu or ribbon.</summary>
  <ContentProperty("Content")>
  Public Class BarItem
    Inherits FrameworkContentElement
    Implements ICommandSource, IBarItem

    Public Shared ReadOnly ContentProperty As DependencyProperty = Reg("Content", GetType(Object), GetType(BarItem))
    Public Shared ReadOnly GlyphProperty As DependencyProperty = Reg("Glyph", GetType(ImageSource), GetType(BarItem))
    Public Shared ReadOnly LargeGlyphProperty As DependencyProperty = Reg("LargeGlyph", GetType(ImageSource), GetType(BarItem))
    Public Shared ReadOnly CommandProperty As DependencyProperty = Reg("Command", GetType(ICommand), GetType(BarItem))
    Public Shared ReadOnly CommandParameterProperty As DependencyProperty = Reg("CommandParameter", GetType(Object), GetType(BarItem))
    Public Shared ReadOnly CommandTargetProperty As DependencyProperty = Reg("CommandTarget", GetType(IInputElement), GetType(BarItem))
    Public Shared ReadOnly IsVisibleProperty As DependencyProperty = Reg("IsVisible", GetType(Boolean), GetType(BarItem), True)
    Public Shared ReadOnly DescriptionProperty As DependencyProperty = Reg("Description", GetType(Object), GetType(BarItem))
    Public Shared ReadOnly RibbonStyleProperty As DependencyProperty = Reg("RibbonStyle", GetType(RibbonItemStyles), GetType(BarItem))
    Public Shared ReadOnly BarItemDisplayModeProperty As DependencyProperty = Reg("BarItemDisplayMode", GetType(BarItemDisplayMode), GetType(BarItem))
    Public Shared ReadOnly GlyphSizeProperty As DependencyProperty = Reg("GlyphSize", GetType(GlyphSize), GetType(BarItem))
    Public Shared ReadOnly AllowGlyphThemingProperty As DependencyProperty = Reg("AllowGlyphTheming", GetType(Boolean), GetType(BarItem))

    Public Event ItemClick As ItemClickEventHandler

    Public Sub New()
      AddHandler IsEnabledChanged, Sub() CommandManager.InvalidateRequerySuggested()
      AddHandler Loaded, AddressOf OnLoaded
      AddHandler Unloaded, AddressOf OnUnloaded
    End Sub
    Protected Overridable Sub OnLoaded(sender As Object, e As RoutedEventArgs)
    End Sub
    Protected Overridable Sub OnUnloaded(sender As Object, e As RoutedEventArgs)
    End Sub

    ''' <summary>The link of this item (created on first use).</summary>
    Public Function GetOrCreateLink() As BarItemLink
      Return If(Links.FirstOrDefault(), CreateLink())
    End Function

    Public Property Content As Object
      Get
        Return GetValue(ContentProperty)
      End Get
      Set(value As Object)
        SetValue(ContentProperty, value)
      End Set
    End Property
    <TypeConverter(GetType(GlyphConverter))>
    Public Property Glyph As ImageSource
      Get
        Return GetValue(GlyphProperty)
      End Get
      Set(value As ImageSource)
        SetValue(GlyphProperty, value)
      End Set
    End Property
    <TypeConverter(GetType(GlyphConverter))>
    Public Property LargeGlyph As ImageSource
      Get
        Return GetValue(LargeGlyphProperty)
      End Get
      Set(value As ImageSource)
        SetValue(LargeGlyphProperty, value)
      End Set
    End Property
    Public Property Command As ICommand Implements ICommandSource.Command
      Get
        Return GetValue(CommandProperty)
      End Get
      Set(value As ICommand)
        SetValue(CommandProperty, value)
      End Set
    End Property
    Public Property CommandParameter As Object Implements ICommandSource.CommandParameter
      Get
        Return GetValue(CommandParameterProperty)
      End Get
      Set(value As Object)
        SetValue(CommandParameterProperty, value)
      End Set
    End Property
    Public Property CommandTarget As IInputElement Implements ICommandSource.CommandTarget
      Get
        Return GetValue(CommandTargetProperty)
      End Get
      Set(value As IInputElement)
        SetValue(CommandTargetProperty, value)
      End Set
    End Property
    Public Property IsVisible As Boolean
      Get
        Return GetValue(IsVisibleProperty)
      End Get
      Set(value As Boolean)
        SetValue(IsVisibleProperty, value)
      End Set
    End Property
    Public Property Description As Object
      Get
        Return GetValue(DescriptionProperty)
      End Get
      Set(value As Object)
        SetValue(DescriptionProperty, value)
      End Set
    End Property
    Public Property RibbonStyle As RibbonItemStyles
      Get
        Return GetValue(RibbonStyleProperty)
      End Get
      Set(value As RibbonItemStyles)
        SetValue(RibbonStyleProperty, value)
      End Set
    End Property
    Public Property BarItemDisplayMode As BarItemDisplayMode
      Get
        Return GetValue(BarItemDisplayModeProperty)
      End Get
      Set(value As BarItemDisplayMode)
        SetValue(BarItemDisplayModeProperty, value)
      End Set
    End Property
    Public Property GlyphSize As GlyphSize
      Get
        Return GetValue(GlyphSizeProperty)
      End Get
      Set(value As GlyphSize)
        SetValue(GlyphSizeProperty, value)
      End Set
    End Property
    Public Property AllowGlyphTheming As Boolean
      Get
        Return GetValue(AllowGlyphThemingProperty)
      End Get
      Set(value As Boolean)
        SetValue(AllowGlyphThemingProperty, value)
      End Set
    End Property

    ''' <summary>The links that show this item (one per container it was added to).</summary>
    Public ReadOnly Property Links As New List(Of BarItemLink)

    ''' <summary>Creates this item's link through the registered link type.</summary>
    Public Function CreateLink() As BarItemLink
      Dim link = BarItemLinkCreator.Default.Create(Me.GetType(), Me)
      link.Item = Me
      Links.Add(link)
      Return link
    End Function

    ''' <summary>Clicks the item: raises ItemClick and runs its command when it can run.</summary>
    Public Overridable Sub PerformClick()
      If Not IsEnabled Then Return
      RunCommand()
    End Sub

    Friend Sub RunCommand()
      OnItemClick(New ItemClickEventArgs(Me, Links.FirstOrDefault()))
      Dim cmd = Command
      If TypeOf cmd Is RoutedCommand Then
        Dim rc = DirectCast(cmd, RoutedCommand)
        Dim target = If(CommandTarget, Keyboard.FocusedElement)
        If rc.CanExecute(CommandParameter, target) Then rc.Execute(CommandParameter, target)
      ElseIf cmd IsNot Nothing AndAlso cmd.CanExecute(CommandParameter) Then
        cmd.Execute(CommandParameter)
      End If
    End Sub

    Protected Overridable Sub OnItemClick(e As ItemClickEventArgs)
      RaiseEvent ItemClick(Me, e)
    End Sub
  End Class

  Public Class BarButtonItem
    Inherits BarItem
    Public Shared ReadOnly PopupMenuProperty As DependencyProperty = Reg("PopupMenu", GetType(PopupMenu), GetType(BarButtonItem))
    Public Property PopupMenu As PopupMenu
      Get
        Return GetValue(PopupMenuProperty)
      End Get
      Set(value As PopupMenu)
        SetValue(PopupMenuProperty, value)
      End Set
    End Property
  End Class

  Public Class BarStaticItem
    Inherits BarItem
  End Class

  Public Class BarItemSeparator
    Inherits BarItem
  End Class

  Public Class BarCheckItem
    Inherits BarButtonItem
    Public Shared ReadOnly IsCheckedProperty As DependencyProperty = DependencyProperty.Register("IsChecked", GetType(Boolean?), GetType(BarCheckItem), New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnIsCheckedChanged))
    Public Shared ReadOnly GroupIndexProperty As DependencyProperty = Reg("GroupIndex", GetType(Integer), GetType(BarCheckItem))
    Public Shared ReadOnly IsThreeStateProperty As DependencyProperty = Reg("IsThreeState", GetType(Boolean), GetType(BarCheckItem))

    Public Event CheckedChanged As ItemClickEventHandler

    Public Property IsChecked As Boolean?
      Get
        Return GetValue(IsCheckedProperty)
      End Get
      Set(value As Boolean?)
        SetValue(IsCheckedProperty, value)
      End Set
    End Property
    Public Property GroupIndex As Integer
      Get
        Return GetValue(GroupIndexProperty)
      End Get
      Set(value As Integer)
        SetValue(GroupIndexProperty, value)
      End Set
    End Property
    Public Property IsThreeState As Boolean
      Get
        Return GetValue(IsThreeStateProperty)
      End Get
      Set(value As Boolean)
        SetValue(IsThreeStateProperty, value)
      End Set
    End Property

    Private Shared Sub OnIsCheckedChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
      DirectCast(d, BarCheckItem).OnCheckedChanged()
    End Sub

    Protected Overridable Sub OnCheckedChanged()
      RaiseEvent CheckedChanged(Me, New ItemClickEventArgs(Me, Links.FirstOrDefault()))
    End Sub

    ''' <summary>A click toggles the check state, then runs the command.</summary>
    Public Overrides Sub PerformClick()
      If Not IsEnabled Then Return
      ' The stub toggles only between True and False, so IsThreeState is ignored and IsChecked
      ' never becomes Nothing from a click. A nonzero GroupIndex only keeps a checked item checked
      ' here; the library also unchecks the other items that share the group index, which this
      ' stub never does.
      If GroupIndex = 0 OrElse IsChecked <> True Then IsChecked = Not (IsChecked = True)
      MyBase.PerformClick()
    End Sub
  End Class

  ''' <summary>An item that opens a sub-menu of items.</summary>
  <ContentProperty("Items")>
  Public Class BarSubItem
    Inherits BarItem
    Public Sub New()
      ' Items and ItemLinks are one and the same collection in this stub, so adding to either
      ' shows up in both; in the library they are separate collections, one of items and one of
      ' links.
      ItemLinks = Items
      AddHandler Items.CollectionChanged, Sub(s, e)
                                            If e.NewItems IsNot Nothing Then
                                              For Each i In e.NewItems
                                                If (TypeOf i Is FrameworkElement OrElse TypeOf i Is FrameworkContentElement) AndAlso LogicalTreeHelper.GetParent(DirectCast(i, DependencyObject)) Is Nothing Then AddLogicalChild(i)
                                              Next
                                            End If
                                          End Sub
    End Sub
    Public ReadOnly Property Items As New BarItemCollection
    Public ReadOnly Property ItemLinks As BarItemCollection
    Public Shared ReadOnly ItemLinksSourceProperty As DependencyProperty = Reg("ItemLinksSource", GetType(IEnumerable), GetType(BarSubItem))
    Public Property ItemLinksSource As IEnumerable
      Get
        Return GetValue(ItemLinksSourceProperty)
      End Get
      Set(value As IEnumerable)
        SetValue(ItemLinksSourceProperty, value)
      End Set
    End Property
    Public Event GetItemData As EventHandler
    ''' <summary>Raised before the sub-menu opens so callers can fill it.</summary>
    Public Sub OnGetItemData()
      ' Nothing in this stub raises GetItemData by itself; it fires only when a caller invokes
      ' OnGetItemData, whereas the library raises it when the sub-menu is about to open.
      RaiseEvent GetItemData(Me, EventArgs.Empty)
    End Sub
  End Class

  ''' <summary>An item that shows a list of links, from ItemLinksSource through ItemTemplate or from ItemLinks.</summary>
  <ContentProperty("ItemLinks")>
  Public Class BarLinkContainerItem
    Inherits BarItem
    Public ReadOnly Property ItemLinks As New BarItemCollection
    Public Shared ReadOnly ItemLinksSourceProperty As DependencyProperty = Reg("ItemLinksSource", GetType(IEnumerable), GetType(BarLinkContainerItem))
    Public Shared ReadOnly ItemTemplateProperty As DependencyProperty = Reg("ItemTemplate", GetType(DataTemplate), GetType(BarLinkContainerItem))
    Public Property ItemLinksSource As IEnumerable
      Get
        Return GetValue(ItemLinksSourceProperty)
      End Get
      Set(value As IEnumerable)
        SetValue(ItemLinksSourceProperty, value)
      End Set
    End Property
    Public Property ItemTemplate As DataTemplate
      Get
        Return GetValue(ItemTemplateProperty)
      End Get
      Set(value As DataTemplate)
        SetValue(ItemTemplateProperty, value)
      End Set
    End Property
  End Class

  ''' <summary>A change to a menu applied after its show event.</summary>
  Public Interface IControllerAction
    Sub Execute(items As BarItemCollection)
  End Interface
  ''' <summary>Removes the item (or link) with ItemLinkName from a menu.</summary>
  Public Class RemoveBarItemLinkAction
    Implements IControllerAction
    Public Property ItemLinkName As String
    Public Sub Execute(items As BarItemCollection) Implements IControllerAction.Execute
      For Each i In items.ToList()
        Dim name = If(TryCast(i, BarItem)?.Name, TryCast(i, BarItemLink)?.BarItemName)
        If name = ItemLinkName Then items.Remove(i)
      Next
    End Sub
  End Class

  ''' <summary>A link shows one item inside one container.</summary>
  Public Class BarItemLink
    Inherits FrameworkContentElement
    Implements IBarItem
    Public Shared ReadOnly ImageSourceProperty As DependencyProperty = Reg("ImageSource", GetType(ImageSource), GetType(BarItemLink))
    Public Shared ReadOnly ContentProperty As DependencyProperty = Reg("Content", GetType(Object), GetType(BarItemLink))
    Public Property Item As BarItem
    ''' <summary>The Name of the linked item.</summary>
    Public ReadOnly Property BarItemName As String
      Get
        Return Item?.Name
      End Get
    End Property
    ''' <summary>The command of the linked item.</summary>
    Public Property Command As ICommand
      Get
        Return Item?.Command
      End Get
      Set(value As ICommand)
        If Item IsNot Nothing Then Item.Command = value
      End Set
    End Property
    Public Property ImageSource As ImageSource
      Get
        Return GetValue(ImageSourceProperty)
      End Get
      Set(value As ImageSource)
        SetValue(ImageSourceProperty, value)
      End Set
    End Property
    Public Property Content As Object
      Get
        Return GetValue(ContentProperty)
      End Get
      Set(value As Object)
        SetValue(ContentProperty, value)
      End Set
    End Property
    Public Property LinkControl As BarItemLinkControl
  End Class

  Public Class BarButtonItemLink
    Inherits BarItemLink
  End Class
  Public Class BarCheckItemLink
    Inherits BarButtonItemLink
  End Class
  Public Class BarSubItemLink
    Inherits BarItemLink
  End Class
  Public Class BarItemLinkSeparator
    Inherits BarItemLink
  End Class

  Public Interface IBarItemLinkControl
    ReadOnly Property Link As BarItemLink
    ReadOnly Property Item As BarItem
  End Interface

  ''' <summary>The element that presents a link.</summary>
  Public Class BarItemLinkControl
    Inherits ContentControl
    Implements IBarItemLinkControl
    Public Sub New()
      AddHandler Loaded, AddressOf OnLoaded
    End Sub
    Public Property Link As BarItemLink Implements IBarItemLinkControl.Link
    Public ReadOnly Property Item As BarItem Implements IBarItemLinkControl.Item
      Get
        Return Link?.Item
      End Get
    End Property
    Protected Overridable Sub OnLoaded(sender As Object, e As RoutedEventArgs)
    End Sub
  End Class
  Public Class BarButtonItemLinkControl
    Inherits BarItemLinkControl
    Public ReadOnly Property ButtonItem As BarButtonItem
      Get
        Return TryCast(Item, BarButtonItem)
      End Get
    End Property
  End Class
  Public Class BarCheckItemLinkControl
    Inherits BarButtonItemLinkControl
  End Class
  Public Class BarSubItemLinkControl
    Inherits BarItemLinkControl
  End Class

  ''' <summary>Reacts to the input of a link control.</summary>
  Public Class BarItemLinkControlStrategy
    Public Sub New(instance As IBarItemLinkControl)
      Me.Owner = instance
    End Sub
    Public ReadOnly Property Owner As IBarItemLinkControl
    Public ReadOnly Property Item As BarItem
      Get
        Return Owner?.Item
      End Get
    End Property
    ''' <summary>
    ''' In this stub a hover is ignored and the method always returns False; in the library the
    ''' strategies react to the mouse, for example opening a sub-item's menu.
    ''' </summary>
    Public Overridable Function OnMouseEnter(args As MouseEventArgs) As Boolean
      Return False
    End Function
  End Class
  Public Class BarSubItemLinkControlStrategy
    Inherits BarItemLinkControlStrategy
    Public Sub New(instance As IBarItemLinkControl)
      MyBase.New(instance)
    End Sub
    Public ReadOnly Property BarSubItem As BarSubItem
      Get
        Return TryCast(Item, BarSubItem)
      End Get
    End Property
  End Class

  ''' <summary>Registry of factories by type, used for links, link controls and strategies.</summary>
  Public Class TypeFactoryRegistry(Of TResult)
    Private ReadOnly Factories As New Dictionary(Of Type, Tuple(Of Type, Func(Of Object, TResult)))
    Private ReadOnly Fallback As Func(Of Type, Object, TResult)
    Public Sub New(fallback As Func(Of Type, Object, TResult))
      Me.Fallback = fallback
    End Sub
    Public Sub RegisterObject(keyType As Type, resultType As Type, factory As Func(Of Object, TResult))
      Factories(keyType) = Tuple.Create(resultType, factory)
    End Sub
    Public Function GetItemType(keyType As Type) As Type
      Dim t = GetRegisteredType(keyType)
      If t IsNot Nothing Then Return t
      Dim made = Fallback(keyType, Nothing)
      Return made?.GetType()
    End Function
    Public Function GetRegisteredType(keyType As Type) As Type
      Dim t = keyType
      While t IsNot Nothing
        If Factories.ContainsKey(t) Then Return Factories(t).Item1
        t = t.BaseType
      End While
      Return Nothing
    End Function
    Public Function Create(keyType As Type, arg As Object) As TResult
      Dim t = keyType
      While t IsNot Nothing
        If Factories.ContainsKey(t) Then Return Factories(t).Item2(arg)
        t = t.BaseType
      End While
      Return Fallback(keyType, arg)
    End Function
  End Class

  Public NotInheritable Class BarItemLinkCreator
    Public Shared ReadOnly Property [Default] As New TypeFactoryRegistry(Of BarItemLink)(
      Function(t, arg)
        If GetType(BarCheckItem).IsAssignableFrom(t) Then Return New BarCheckItemLink()
        If GetType(BarButtonItem).IsAssignableFrom(t) Then Return New BarButtonItemLink()
        If GetType(BarSubItem).IsAssignableFrom(t) Then Return New BarSubItemLink()
        If GetType(BarItemSeparator).IsAssignableFrom(t) Then Return New BarItemLinkSeparator()
        Return New BarItemLink()
      End Function)
  End Class

  Public NotInheritable Class BarItemLinkControlCreator
    Public Shared ReadOnly Property [Default] As New TypeFactoryRegistry(Of BarItemLinkControl)(
      Function(t, arg)
        If GetType(BarCheckItemLink).IsAssignableFrom(t) Then Return New BarCheckItemLinkControl()
        If GetType(BarButtonItemLink).IsAssignableFrom(t) Then Return New BarButtonItemLinkControl()
        If GetType(BarSubItemLink).IsAssignableFrom(t) Then Return New BarSubItemLinkControl()
        Return New BarItemLinkControl()
      End Function)
  End Class

  Public NotInheritable Class BarItemLinkControlStrategyCreator
    Public Shared ReadOnly Property [Default] As New TypeFactoryRegistry(Of BarItemLinkControlStrategy)(
      Function(t, arg) New BarItemLinkControlStrategy(TryCast(arg, IBarItemLinkControl)))
  End Class

  ''' <summary>A context or drop-down menu of bar items.</summary>
  <ContentProperty("Items")>
  Public Class PopupMenu
    Inherits Popup
    Public ReadOnly Property Items As New BarItemCollection
    ''' <summary>The items join this menu's logical tree, so their bindings see its DataContext.</summary>
    Public Sub New()
      AddHandler Items.CollectionChanged, Sub(s, e)
                                            If e.OldItems IsNot Nothing Then
                                              For Each i In e.OldItems
                                                If TypeOf i Is DependencyObject AndAlso LogicalTreeHelper.GetParent(DirectCast(i, DependencyObject)) Is Me Then RemoveLogicalChild(i)
                                              Next
                                            End If
                                            If e.NewItems IsNot Nothing Then
                                              For Each i In e.NewItems
                                                If (TypeOf i Is FrameworkElement OrElse TypeOf i Is FrameworkContentElement) AndAlso LogicalTreeHelper.GetParent(DirectCast(i, DependencyObject)) Is Nothing Then AddLogicalChild(i)
                                              Next
                                            End If
                                          End Sub
    End Sub
    ''' <summary>The links of the menu's items.</summary>
    Public ReadOnly Property ItemLinks As IList(Of BarItemLink)
      Get
        ' A new list is built on each read, so adding to or removing from the returned list leaves
        ' the menu unchanged, unlike the library's live ItemLinks collection. An item with no link
        ' gets one created and stored in its Links by this getter.
        Return Items.Select(Function(i) If(TryCast(i, BarItemLink), TryCast(i, BarItem)?.GetOrCreateLink())).Where(Function(l) l IsNot Nothing).ToList()
      End Get
    End Property
    Public Event Opening As CancelEventHandler
    ''' <summary>
    ''' This event shadows Popup.Closed and is raised only from ClosePopup, so a menu dismissed by a
    ''' click outside it (StaysOpen is False) closes without raising it.
    ''' </summary>
    Public Shadows Event Closed As EventHandler

    ''' <summary>Opens the menu on the element (raising Opening, which may cancel), showing its items as menu items.</summary>
    Public Sub ShowPopup(control As UIElement)
      Dim e As New CancelEventArgs()
      RaiseEvent Opening(Me, e)
      If e.Cancel Then Return
      ' The stub draws the menu itself as a plain WPF StackPanel of elements from BarItemVisuals,
      ' rebuilt on every ShowPopup, rather than with the library's own bar controls and theme.
      Dim panel As New StackPanel With {.Background = SystemColors.MenuBrush}
      For Each i In Items
        Dim mi = BarItemVisuals.CreateMenuItem(i)
        If TypeOf mi Is MenuItem Then AddHandler DirectCast(mi, MenuItem).Click, Sub() ClosePopup()
        panel.Children.Add(mi)
      Next
      Child = New Border With {.Child = panel, .BorderBrush = SystemColors.ActiveBorderBrush, .BorderThickness = New Thickness(1)}
      StaysOpen = False
      PlacementTarget = control
      IsOpen = True
    End Sub
    Public Sub ClosePopup()
      If IsOpen Then
        IsOpen = False
        RaiseEvent Closed(Me, EventArgs.Empty)
      End If
    End Sub
  End Class

  ''' <summary>Attached menus of elements, and the bars of a window.</summary>
  <ContentProperty("Items")>
  Public Class BarManager
    Inherits ContentControl
    Public Shared ReadOnly DXContextMenuProperty As DependencyProperty = DependencyProperty.RegisterAttached("DXContextMenu", GetType(PopupMenu), GetType(BarManager), New FrameworkPropertyMetadata(Nothing, AddressOf OnContextMenuChanged))

    ''' <summary>A right click on the element opens its menu (at the mouse).</summary>
    Friend Shared Sub OnContextMenuChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
      Dim el = TryCast(d, UIElement)
      If el Is Nothing Then Return
      RemoveHandler el.MouseRightButtonUp, AddressOf OpenContextMenu
      If e.NewValue IsNot Nothing Then AddHandler el.MouseRightButtonUp, AddressOf OpenContextMenu
    End Sub
    Private Shared Sub OpenContextMenu(sender As Object, e As MouseButtonEventArgs)
      Dim el = DirectCast(sender, UIElement)
      Dim menu = If(GetDXContextMenu(el), ContextMenuManager.GetContextMenu(el))
      If menu Is Nothing Then Return
      menu.Placement = GetDXContextMenuPlacement(el)
      menu.ShowPopup(el)
      e.Handled = True
    End Sub
    Public Shared ReadOnly DXContextMenuPlacementProperty As DependencyProperty = Att("DXContextMenuPlacement", GetType(PlacementMode), GetType(BarManager), PlacementMode.MousePoint)
    Public ReadOnly Property Items As New BarItemCollection
    Public ReadOnly Property Bars As New ObservableCollection(Of Bar)

    Public Shared Sub SetDXContextMenu(element As DependencyObject, value As PopupMenu)
      element.SetValue(DXContextMenuProperty, value)
    End Sub
    Public Shared Function GetDXContextMenu(element As DependencyObject) As PopupMenu
      Return element.GetValue(DXContextMenuProperty)
    End Function
    Public Shared Sub SetDXContextMenuPlacement(element As DependencyObject, value As PlacementMode)
      element.SetValue(DXContextMenuPlacementProperty, value)
    End Sub
    Public Shared Function GetDXContextMenuPlacement(element As DependencyObject) As PlacementMode
      Return element.GetValue(DXContextMenuPlacementProperty)
    End Function
  End Class

  ''' <summary>The context menu attached to an element in XAML.</summary>
  Public NotInheritable Class ContextMenuManager
    ''' <summary>Opens the element's attached context menu.</summary>
    Public Shared Sub ShowElementContextMenu(element As DependencyObject)
      Dim menu = GetContextMenu(element)
      If menu IsNot Nothing Then menu.ShowPopup(TryCast(element, UIElement))
    End Sub
    Public Shared ReadOnly ContextMenuProperty As DependencyProperty = DependencyProperty.RegisterAttached("ContextMenu", GetType(PopupMenu), GetType(ContextMenuManager), New FrameworkPropertyMetadata(Nothing, AddressOf BarManager.OnContextMenuChanged))
    Public Shared Sub SetContextMenu(element As DependencyObject, value As PopupMenu)
      element.SetValue(ContextMenuProperty, value)
    End Sub
    Public Shared Function GetContextMenu(element As DependencyObject) As PopupMenu
      Return element.GetValue(ContextMenuProperty)
    End Function
  End Class

  <ContentProperty("ItemLinks")>
  Public Class Bar
    Inherits FrameworkContentElement
    Public ReadOnly Property ItemLinks As New BarItemCollection
    Public Property Caption As String
    Public Property Visibility As Visibility
  End Class

  ''' <summary>A tool bar that holds bar items.</summary>
  <ContentProperty("Items")>
  Public Class ToolBarControl
    Inherits BarItemsHost
    Public Property AllowCustomizationMenu As Boolean = True
    Public Property BarItemDisplayMode As BarItemDisplayMode
    Public Property Caption As String
  End Class

  ''' <summary>A status bar that holds bar items.</summary>
  <ContentProperty("Items")>
  Public Class StatusBarControl
    Inherits BarItemsHost
    Public Property Caption As String
  End Class

End Namespace

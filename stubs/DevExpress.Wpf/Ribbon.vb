' Stand-in for DevExpress.Xpf.Ribbon (DevExpress WPF Ribbon): ribbon, categories, pages, groups and backstage items as plain WPF items controls.
Imports System.Windows.Markup
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core.Native

Namespace DevExpress.Xpf.Ribbon

  Public Enum RibbonStyle
    Office2010
    Office2019
  End Enum

  ''' <summary>The ribbon: holds page categories (or pages directly), the application menu and the quick access items.</summary>
  Public Class RibbonControl
    Inherits ItemsControl
    Public Property RibbonStyle As RibbonStyle
    Public Property AllowCustomization As Boolean = True
    Public Property ShowApplicationButton As Boolean = True
    Public Property ToolbarShowCustomizationButton As Boolean = True
    Public Property ApplicationMenu As Object

    Public Event RibbonPopupMenuShowing As EventHandler(Of RibbonPopupMenuShowingEventArgs)

    ''' <summary>Shows the application button (it opens and closes ApplicationMenu), the pages, and ApplicationMenu under them.</summary>
    Public Sub New()
      Dim root As New FrameworkElementFactory(GetType(StackPanel))
      Dim button As New FrameworkElementFactory(GetType(System.Windows.Controls.Primitives.ToggleButton), "PART_ApplicationButton")
      button.SetValue(ContentControl.ContentProperty, "File")
      button.SetValue(HorizontalAlignmentProperty, HorizontalAlignment.Left)
      button.SetBinding(System.Windows.Controls.Primitives.ToggleButton.IsCheckedProperty, New Binding("ApplicationMenu.IsOpen") With {.RelativeSource = RelativeSource.TemplatedParent, .Mode = BindingMode.TwoWay})
      root.AppendChild(button)
      root.AppendChild(New FrameworkElementFactory(GetType(ItemsPresenter)))
      Dim menu As New FrameworkElementFactory(GetType(ContentPresenter))
      menu.SetBinding(ContentPresenter.ContentProperty, New Binding("ApplicationMenu") With {.RelativeSource = RelativeSource.TemplatedParent})
      root.AppendChild(menu)
      Template = New ControlTemplate(GetType(RibbonControl)) With {.VisualTree = root}
    End Sub
    Public Overrides Sub OnApplyTemplate()
      MyBase.OnApplyTemplate()
      DirectCast(GetTemplateChild("PART_ApplicationButton"), UIElement).Visibility = If(ShowApplicationButton AndAlso ApplicationMenu IsNot Nothing, Visibility.Visible, Visibility.Collapsed)
    End Sub



    Public Shared ReadOnly SelectedPageProperty As DependencyProperty = Reg("SelectedPage", GetType(RibbonPage), GetType(RibbonControl))
    Public Property SelectedPage As RibbonPage
      Get
        Return GetValue(SelectedPageProperty)
      End Get
      Set(value As RibbonPage)
        SetValue(SelectedPageProperty, value)
      End Set
    End Property

    Protected Overridable Sub OnRibbonPopupMenuShowing(e As RibbonPopupMenuShowingEventArgs)
      RaiseEvent RibbonPopupMenuShowing(Me, e)
    End Sub
  End Class

  Public Class RibbonPopupMenuShowingEventArgs
    Inherits EventArgs
    Public Sub New(menu As PopupMenu)
      Me.Menu = menu
    End Sub
    Public ReadOnly Property Menu As PopupMenu
    Public Property Cancel As Boolean
  End Class

  Public Class RibbonPageCategoryBase
    Inherits ItemsControl
    Public Property Caption As Object
  End Class

  Public Class RibbonDefaultPageCategory
    Inherits RibbonPageCategoryBase
  End Class


  ''' <summary>A ribbon tab: holds page groups.</summary>
  Public Class RibbonPage
    Inherits ItemsControl
    Public Shared ReadOnly CaptionProperty As DependencyProperty = Reg("Caption", GetType(Object), GetType(RibbonPage))
    Public Property Caption As Object
      Get
        Return GetValue(CaptionProperty)
      End Get
      Set(value As Object)
        SetValue(CaptionProperty, value)
      End Set
    End Property
    Public Property Text As String
    Public Property IsSelected As Boolean
  End Class

  ''' <summary>The element of a page group on the ribbon (the group itself here).</summary>
  Public Class RibbonPageGroupControl
    Inherits BarItemsHost
    ''' <summary>The ribbon that shows this group.</summary>
    Public ReadOnly Property Ribbon As RibbonControl
      Get
        Return DevExpress.Xpf.Core.Native.LayoutHelper.FindParentObject(Of RibbonControl)(Me)
      End Get
    End Property
    ''' <summary>The element holding this group and its sibling groups (the page).</summary>
    Public ReadOnly Property PageGroupsControl As FrameworkElement
      Get
        Return If(DevExpress.Xpf.Core.Native.LayoutHelper.FindParentObject(Of RibbonPage)(Me), TryCast(VisualTreeHelper.GetParent(Me), FrameworkElement))
      End Get
    End Property
    ''' <summary>Groups are never collapsed by the stand-in.</summary>
    Public ReadOnly Property IsCollapsed As Boolean
      Get
        Return False
      End Get
    End Property
  End Class
  ''' <summary>A copy of a group shown in a popup; Owner is the group on the ribbon.</summary>
  Public Class RibbonPageGroupInPopupControl
    Inherits RibbonPageGroupControl
    Public Property Owner As RibbonPageGroupControl
  End Class

  ''' <summary>A group of bar items on a ribbon page.</summary>
  Public Class RibbonPageGroup
    Inherits RibbonPageGroupControl
    Public Shared ReadOnly CaptionProperty As DependencyProperty = Reg("Caption", GetType(Object), GetType(RibbonPageGroup))
    Public Property Caption As Object
      Get
        Return GetValue(CaptionProperty)
      End Get
      Set(value As Object)
        SetValue(CaptionProperty, value)
      End Set
    End Property
    Public Property CaptionButtonVisibility As Visibility = Visibility.Visible
    Public ReadOnly Property ItemLinks As ItemCollection
      Get
        Return Items
      End Get
    End Property
  End Class

  ''' <summary>A tab of the ribbon's backstage view: Content is its caption, ControlPane what it shows.</summary>
  <ContentProperty("ControlPane")>
  Public Class BackstageTabItem
    Inherits ContentControl
    Public Property ControlPane As Object
    Public Property Glyph As ImageSource
    Public Property IsSelected As Boolean
    ''' <summary>The backstage view that holds this tab.</summary>
    Public ReadOnly Property Backstage As BackstageViewControl
      Get
        Return TryCast(Parent, BackstageViewControl)
      End Get
    End Property
  End Class

  ''' <summary>A button of the ribbon's backstage view.</summary>
  Public Class BackstageButtonItem
    Inherits ContentControl
    Implements ICommandSource
    Public Shared ReadOnly CommandProperty As DependencyProperty = Reg("Command", GetType(ICommand), GetType(BackstageButtonItem))
    Public Property Command As ICommand Implements ICommandSource.Command
      Get
        Return GetValue(CommandProperty)
      End Get
      Set(value As ICommand)
        SetValue(CommandProperty, value)
      End Set
    End Property
    Public Property CommandParameter As Object Implements ICommandSource.CommandParameter
    Public Property CommandTarget As IInputElement Implements ICommandSource.CommandTarget
    Public Property Glyph As ImageSource
    Public Event Click As EventHandler
    Public Sub PerformClick()
      RaiseEvent Click(Me, EventArgs.Empty)
      OnClick()
    End Sub
    ''' <summary>What a click does: runs Command when it can run.</summary>
    Protected Overridable Sub OnClick()
      If Command IsNot Nothing AndAlso Command.CanExecute(CommandParameter) Then Command.Execute(CommandParameter)
    End Sub
    Protected Overrides Sub OnMouseLeftButtonUp(e As System.Windows.Input.MouseButtonEventArgs)
      MyBase.OnMouseLeftButtonUp(e)
      PerformClick()
    End Sub
  End Class

  ''' <summary>The ribbon's backstage (application menu) view, shown while IsOpen: its tabs on the left (a BackstageTabItem shows its Content as caption and its ControlPane when selected) and its buttons.</summary>
  Public Class BackstageViewControl
    Inherits TabControl
    Protected Overrides Function IsItemItsOwnContainerOverride(item As Object) As Boolean
      Return Not TypeOf item Is BackstageTabItem
    End Function
    Protected Overrides Sub PrepareContainerForItemOverride(element As DependencyObject, item As Object)
      MyBase.PrepareContainerForItemOverride(element, item)
      Dim tab = TryCast(item, BackstageTabItem)
      If tab IsNot Nothing Then DirectCast(element, TabItem).Header = tab.Content : DirectCast(element, TabItem).Content = tab.ControlPane
    End Sub
    Public Shared ReadOnly IsOpenProperty As DependencyProperty = DependencyProperty.Register("IsOpen", GetType(Boolean), GetType(BackstageViewControl), New FrameworkPropertyMetadata(False, Sub(d, e) DirectCast(d, BackstageViewControl).Visibility = If(CBool(e.NewValue), Visibility.Visible, Visibility.Collapsed)))
    Public Sub New()
      Visibility = Visibility.Collapsed
      TabStripPlacement = Dock.Left
    End Sub
    Public Property IsOpen As Boolean
      Get
        Return GetValue(IsOpenProperty)
      End Get
      Set(value As Boolean)
        SetValue(IsOpenProperty, value)
      End Set
    End Property
    Public Sub Close()
      IsOpen = False
    End Sub
  End Class


End Namespace

Namespace DevExpress.Xpf.Ribbon.Themes
  Public Enum RibbonThemeKeys
    ReduceLevelTemplate
  End Enum
  ''' <summary>Resource key of a ribbon theme resource.</summary>
  Public Class RibbonThemeKeyExtension
    Inherits DevExpress.Xpf.Core.ThemeKeyExtensionBase(Of RibbonThemeKeys)
  End Class
End Namespace

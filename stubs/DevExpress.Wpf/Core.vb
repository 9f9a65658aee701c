' Stand-in for DevExpress.Xpf.Core (DevExpress WPF Core): themed window, tab control, decorators, theme names and image markup, on plain WPF classes.
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media.Imaging
Imports DevExpress.Xpf.Core.Native

Namespace DevExpress.Xpf.Core

  ''' <summary>The vendor's window with a themed title bar: a plain Window here.</summary>
  Public Class ThemedWindow
    Inherits Window
  End Class

  Public Class ThemedWindowIcon
    Inherits Control
  End Class

  Public Enum HeaderLocation
    None
    Left
    Top
    Right
    Bottom
  End Enum

  Public Enum NewButtonShowMode
    NoWhere
    InTabPanel
  End Enum

  ''' <summary>How the tab headers are laid out.</summary>
  Public Class TabControlViewBase
    Inherits Freezable
    Public Shared ReadOnly HeaderLocationProperty As DependencyProperty = Reg("HeaderLocation", GetType(HeaderLocation), GetType(TabControlViewBase), HeaderLocation.Top)
    Public Shared ReadOnly NewButtonShowModeProperty As DependencyProperty = Reg("NewButtonShowMode", GetType(NewButtonShowMode), GetType(TabControlViewBase))
    Public Property HeaderLocation As HeaderLocation
      Get
        Return GetValue(HeaderLocationProperty)
      End Get
      Set(value As HeaderLocation)
        SetValue(HeaderLocationProperty, value)
      End Set
    End Property
    Public Property NewButtonShowMode As NewButtonShowMode
      Get
        Return GetValue(NewButtonShowModeProperty)
      End Get
      Set(value As NewButtonShowMode)
        SetValue(NewButtonShowModeProperty, value)
      End Set
    End Property
    Protected Overrides Function CreateInstanceCore() As Freezable
      Return DirectCast(Activator.CreateInstance(Me.GetType()), Freezable)
    End Function
  End Class

  Public Class TabControlTabHidingEventArgs
    Inherits CancelEventArgs
    Public Sub New(item As Object, index As Integer)
      Me.Item = item
      Me.TabIndex = index
    End Sub
    Public ReadOnly Property Item As Object
    Public ReadOnly Property TabIndex As Integer
  End Class
  Public Class TabControlTabRemovingEventArgs
    Inherits TabControlTabHidingEventArgs
    Public Sub New(item As Object, index As Integer)
      MyBase.New(item, index)
    End Sub
  End Class
  Public Class TabControlSelectionChangedEventArgs
    Inherits EventArgs
    Public Sub New(oldIndex As Integer, newIndex As Integer, oldItem As Object, newItem As Object)
      Me.OldSelectedIndex = oldIndex
      Me.NewSelectedIndex = newIndex
      Me.OldSelectedItem = oldItem
      Me.NewSelectedItem = newItem
    End Sub
    Public ReadOnly Property OldSelectedIndex As Integer
    Public ReadOnly Property NewSelectedIndex As Integer
    Public ReadOnly Property OldSelectedItem As Object
    Public ReadOnly Property NewSelectedItem As Object
  End Class

  ''' <summary>Tab control on the WPF TabControl, with the vendor's view, add, hide and remove operations.</summary>
  Public Class DXTabControl
    Inherits TabControl
    Public Shared ReadOnly ViewProperty As DependencyProperty = Reg("View", GetType(TabControlViewBase), GetType(DXTabControl))
    ''' <summary>The template drawn behind the tab headers (kept as set; the stand-in draws the WPF tab control).</summary>
    Public Property BackgroundTemplate As DataTemplate

    Public Event TabHiding As EventHandler(Of TabControlTabHidingEventArgs)
    Public Event TabRemoving As EventHandler(Of TabControlTabRemovingEventArgs)
    Public Shadows Event SelectionChanged As EventHandler(Of TabControlSelectionChangedEventArgs)

    Public Property View As TabControlViewBase
      Get
        Return GetValue(ViewProperty)
      End Get
      Set(value As TabControlViewBase)
        SetValue(ViewProperty, value)
      End Set
    End Property

    Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
      MyBase.OnSelectionChanged(e)
      Dim oldItem = e.RemovedItems.Cast(Of Object).FirstOrDefault()
      Dim newItem = e.AddedItems.Cast(Of Object).FirstOrDefault()
      RaiseEvent SelectionChanged(Me, New TabControlSelectionChangedEventArgs(If(oldItem Is Nothing, -1, Items.IndexOf(oldItem)), SelectedIndex, oldItem, newItem))
    End Sub

    ''' <summary>Adds a new tab item (to Items when there is no ItemsSource) and selects it.</summary>
    Public Overridable Function AddNewTabItem() As Object
      If ItemsSource IsNot Nothing Then Return Nothing
      Dim item As New DXTabItem()
      Items.Add(item)
      SelectedItem = item
      Return item
    End Function


    ''' <summary>Removes a tab (raising TabRemoving, which may cancel).</summary>
    Public Function RemoveTabItem(item As Object) As Boolean
      Dim index = Items.IndexOf(item)
      If index < 0 Then Return False
      Dim e As New TabControlTabRemovingEventArgs(item, index)
      RaiseEvent TabRemoving(Me, e)
      If e.Cancel Then Return False
      Dim list = TryCast(ItemsSource, IList)
      If list IsNot Nothing Then
        list.Remove(item)
      ElseIf ItemsSource Is Nothing Then
        Items.Remove(item)
      Else
        Return False
      End If
      Return True
    End Function
  End Class

  ''' <summary>Properties shared by the items of the vendor's selectors (tabs): IsSelected is the WPF selector's.</summary>
  Public NotInheritable Class SelectorItemBase(Of TContainer, TItem)
    Public Shared ReadOnly IsSelectedProperty As DependencyProperty = System.Windows.Controls.Primitives.Selector.IsSelectedProperty
    Private Sub New()
    End Sub
  End Class

  Public Class DXTabItem
    Inherits TabItem
    ''' <summary>The tab control that holds this tab.</summary>
    Public ReadOnly Property Owner As DXTabControl
      Get
        Return TryCast(ItemsControl.ItemsControlFromItemContainer(Me), DXTabControl)
      End Get
    End Property
    Public Property Glyph As ImageSource
    Public Property AllowHide As Boolean = True
    ''' <summary>The vendor's header backgrounds, normal and selected (kept as set).</summary>
    Public Property NormalBackgroundTemplate As DataTemplate
    Public Property SelectedBackgroundTemplate As DataTemplate
    Public Property CloseCommand As ICommand
  End Class

  ''' <summary>An item shown in a themed window header: a button, whose Command runs on a click.</summary>
  Public Class HeaderItemControl
    Inherits Button
  End Class

  ''' <summary>Shows a loading indicator over its content while IsSplashScreenShown (here: a plain decorator).</summary>
  Public Class LoadingDecorator
    Inherits ContentControl
    ''' <summary>
    ''' Kept as set in this stub and has no effect, unlike DevExpress, where it decides what the
    ''' decorator locks while its indicator is shown.
    ''' </summary>
    Public Property OwnerLock As Object
  End Class

  ''' <summary>A wait indicator shown while DeferedVisibility is True.</summary>
  Public Class WaitIndicator
    Inherits ContentControl
    Public Shared ReadOnly DeferedVisibilityProperty As DependencyProperty = DependencyProperty.Register("DeferedVisibility", GetType(Boolean), GetType(WaitIndicator), New FrameworkPropertyMetadata(False, AddressOf OnDeferedVisibilityChanged))
    Public Sub New()
      Visibility = Visibility.Collapsed
    End Sub
    Public Property DeferedVisibility As Boolean
      Get
        Return GetValue(DeferedVisibilityProperty)
      End Get
      Set(value As Boolean)
        SetValue(DeferedVisibilityProperty, value)
      End Set
    End Property
    Private Shared Sub OnDeferedVisibilityChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
      DirectCast(d, WaitIndicator).Visibility = If(CBool(e.NewValue), Visibility.Visible, Visibility.Collapsed)
    End Sub
  End Class

  ''' <summary>Theme names set on elements; the stand-in keeps the names, no theme is applied.</summary>
  Public NotInheritable Class ThemeManager
    Public Shared ReadOnly ThemeNameProperty As DependencyProperty = DependencyProperty.RegisterAttached("ThemeName", GetType(String), GetType(ThemeManager), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.Inherits))
    Public Shared ReadOnly ThemeProperty As DependencyProperty = DependencyProperty.RegisterAttached("Theme", GetType(Theme), GetType(ThemeManager), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.Inherits))
    Public Shared Sub SetThemeName(element As DependencyObject, value As String)
      element.SetValue(ThemeNameProperty, value)
    End Sub
    Public Shared Function GetThemeName(element As DependencyObject) As String
      Return element.GetValue(ThemeNameProperty)
    End Function
    Public Shared Sub SetTheme(element As DependencyObject, value As Theme)
      element.SetValue(ThemeProperty, value)
    End Sub
    Public Shared Function GetTheme(element As DependencyObject) As Theme
      Return element.GetValue(ThemeProperty)
    End Function
    Public Shared ReadOnly Property ActualApplicationThemeName As String
      Get
        Return ApplicationThemeHelper.ApplicationThemeName
      End Get
    End Property
  End Class

  Public NotInheritable Class ApplicationThemeHelper
    ''' <summary>
    ''' Setting this only stores the name in this stub, unlike DevExpress, where setting
    ''' ApplicationThemeName applies that theme to the application's themed windows and controls.
    ''' </summary>
    Public Shared Property ApplicationThemeName As String = Theme.Office2019ColorfulName
  End Class

  ''' <summary>A named theme.</summary>
  <TypeConverter(GetType(ThemeConverter))>
  Public Class Theme
    Public Const Office2019ColorfulName As String = "Office2019Colorful"
    Public Sub New(name As String)
      Me.Name = name
    End Sub
    Public ReadOnly Property Name As String
    Public Overrides Function ToString() As String
      Return Name
    End Function
  End Class
  Public Class ThemeConverter
    Inherits TypeConverter
    Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
      Return sourceType Is GetType(String)
    End Function
    Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object) As Object
      Return New Theme(CStr(value))
    End Function
  End Class

  ''' <summary>Markup for a vendor image by file name, through the image cache (a blank placeholder when the image is not shipped).</summary>
  <MarkupExtensionReturnType(GetType(ImageSource))>
  Public Class DXImageExtension
    Inherits MarkupExtension
    Public Sub New()
    End Sub
    Public Sub New(image As String)
      Me.Image = image
    End Sub
    Public Property Image As String
    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
      If String.IsNullOrEmpty(Image) Then Return Nothing
      Return BitmapFrame.Create(DevExpress.Images.ImageResourceCache.Default.GetResource("images/" & Image.ToLowerInvariant()), BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.OnLoad)
    End Function
  End Class

  ''' <summary>Resource key of a theme colour (a plain ComponentResourceKey-like key).</summary>
  Public Class ThemeResourceKeyExtension
    Inherits ResourceKey
    Public Property ColorName As String
    Public Property ResourceKey As String
    Public Property ThemeName As String
    Public Overrides ReadOnly Property Assembly As Reflection.Assembly
      Get
        Return GetType(ThemeResourceKeyExtension).Assembly
      End Get
    End Property
    Public Overrides Function Equals(obj As Object) As Boolean
      Dim o = TryCast(obj, ThemeResourceKeyExtension)
      Return o IsNot Nothing AndAlso o.GetType() Is Me.GetType() AndAlso o.ColorName = ColorName AndAlso o.ResourceKey = ResourceKey AndAlso o.ThemeName = ThemeName
    End Function
    Public Overrides Function GetHashCode() As Integer
      Return (Me.GetType().Name & "|" & ColorName & "|" & ResourceKey & "|" & ThemeName).GetHashCode()
    End Function
    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
      Return Me
    End Function
  End Class
  Public Class PaletteBrushThemeKeyExtension
    Inherits ThemeResourceKeyExtension
  End Class

  ''' <summary>Resource key of a theme resource of an enum kind (grid rows, ribbon...); equal keys find the same resource.</summary>
  Public Class ThemeKeyExtensionBase(Of TKey)
    Inherits ResourceKey
    Public Property ResourceKey As TKey
    Public Property ThemeName As String
    Public Property IsThemeIndependent As Boolean
    Public Overrides ReadOnly Property Assembly As Reflection.Assembly
      Get
        Return GetType(ThemeKeyExtensionBase(Of TKey)).Assembly
      End Get
    End Property
    Public Overrides Function Equals(obj As Object) As Boolean
      Dim o = TryCast(obj, ThemeKeyExtensionBase(Of TKey))
      Return o IsNot Nothing AndAlso o.GetType() Is Me.GetType() AndAlso Object.Equals(o.ResourceKey, ResourceKey) AndAlso (IsThemeIndependent OrElse o.IsThemeIndependent OrElse o.ThemeName = ThemeName)
    End Function
    Public Overrides Function GetHashCode() As Integer
      Return (Me.GetType().FullName & "|" & ResourceKey.ToString()).GetHashCode()
    End Function
    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
      Return Me
    End Function
  End Class

  ''' <summary>The value of a summary or cell that was never given one.</summary>
  Public NotInheritable Class Undefined
    Public Shared ReadOnly Value As New Undefined
    Private Sub New()
    End Sub
    Public Overrides Function ToString() As String
      Return String.Empty
    End Function
  End Class

  ''' <summary>An adorner that shows one element at a location over the adorned element.</summary>
  Public Class PositionedAdornerContainer
    Inherits Adorner
    Private ReadOnly Child As UIElement
    Private Location As Point
    Public Sub New(adornedElement As UIElement, child As UIElement)
      MyBase.New(adornedElement)
      Me.Child = child
      If child IsNot Nothing Then AddVisualChild(child)
    End Sub
    Public Sub UpdateLocation(location As Point)
      Me.Location = location
      InvalidateArrange()
    End Sub
    Protected Overrides ReadOnly Property VisualChildrenCount As Integer
      Get
        Return If(Child Is Nothing, 0, 1)
      End Get
    End Property
    Protected Overrides Function GetVisualChild(index As Integer) As Visual
      Return Child
    End Function
    Protected Overrides Function MeasureOverride(constraint As Size) As Size
      Child?.Measure(constraint)
      Return If(Child Is Nothing, New Size(), Child.DesiredSize)
    End Function
    Protected Overrides Function ArrangeOverride(finalSize As Size) As Size
      Child?.Arrange(New Rect(Location, Child.DesiredSize))
      Return finalSize
    End Function
  End Class

  ''' <summary>A drop target of a drag and drop operation.</summary>
  Public Interface IDropTarget
    Sub OnDragOver(source As UIElement, pt As Point)
    Sub Drop(source As UIElement, pt As Point)
    Sub OnDragLeave()
  End Interface

End Namespace

Namespace DevExpress.Xpf.Core.Native

  ''' <summary>Visual tree look-ups.</summary>
  Public NotInheritable Class LayoutHelper
    Public Shared Function FindParentObject(Of T As Class)(child As DependencyObject) As T
      Dim current = child
      While current IsNot Nothing
        If TypeOf current Is T Then Return DirectCast(CObj(current), T)
        If TypeOf current Is Visual OrElse TypeOf current Is Media3D.Visual3D Then
          current = VisualTreeHelper.GetParent(current)
        Else
          current = LogicalTreeHelper.GetParent(current)
        End If
      End While
      Return Nothing
    End Function
  End Class

  ''' <summary>The presenter of a tab header.</summary>
  Public Class HeaderContainerPresenter
    Inherits ContentPresenter
  End Class

End Namespace

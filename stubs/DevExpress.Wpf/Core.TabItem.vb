' Stand-in for DevExpress.Xpf.Core (DevExpress WPF Core): further members of its tab item.
Namespace DevExpress.Xpf.Core
  Partial Public Class DXTabItem
    ''' <summary>Its own default style (Themes/Generic.xaml): the header shown by a HeaderContainerPresenter named container, as the vendor's.</summary>
    Shared Sub New()
      DefaultStyleKeyProperty.OverrideMetadata(GetType(DXTabItem), New System.Windows.FrameworkPropertyMetadata(GetType(DXTabItem)))
    End Sub

    ''' <summary>Whether the user may drag the tab to another place (kept as set: the stand-in's tabs are not dragged).</summary>
    Public Property AllowDrag As Boolean = True

    ''' <summary>Called when the tab is selected or unselected.</summary>
    Protected Overridable Sub OnIsSelectedChanged(oldValue As Boolean, newValue As Boolean)
    End Sub

    Protected Overrides Sub OnSelected(e As System.Windows.RoutedEventArgs)
      MyBase.OnSelected(e)
      OnIsSelectedChanged(False, True)
    End Sub

    Protected Overrides Sub OnUnselected(e As System.Windows.RoutedEventArgs)
      MyBase.OnUnselected(e)
      OnIsSelectedChanged(True, False)
    End Sub
  End Class
End Namespace

' Extends the DevExpress RibbonControl so that elements inside ribbon page groups can learn how
' much ribbon width is left for them. An element opts in through the attached
' CalculateAvailableSpace property, which registers it with its ribbon. Whenever the ribbon's
' render size or a child's desired size changes, each registered element gets the read-only
' attached AvailableSpace value recomputed: the ribbon width minus the widths of the other page
' groups, the group's padding around the element and a fixed 20. The calculation is queued on the
' dispatcher so it reads widths from a finished layout pass.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports DevExpress.Xpf.Ribbon
Imports DevExpress.Xpf.Ribbon.Internal
Imports DevExpress.Xpf.Ribbon.Themes
Imports DevExpress.Xpf.Utils
Namespace Controls
Public Class CronoRibbonControl
    Inherits RibbonControl
    ''' <summary>
    ''' Setting this to True on an element inside the ribbon registers it for AvailableSpace
    ''' updates; setting it to False unregisters it.
    ''' </summary>
    Public Shared ReadOnly CalculateAvailableSpaceProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("CalculateAvailableSpace", GetType(Boolean), GetType(CronoRibbonControl), New FrameworkPropertyMetadata(False, AddressOf OnCalculateAvailableSpaceAttachedPropertyChanged))
    ''' <summary>
    ''' The key stays private so only this class can write AvailableSpace, while anyone can read it
    ''' through AvailableSpaceProperty or GetAvailableSpace.
    ''' </summary>
    Private Shared ReadOnly AvailableSpacePropertyKey As DependencyPropertyKey = _
        DependencyProperty.RegisterAttachedReadOnly("AvailableSpace", GetType(Double), GetType(CronoRibbonControl), New FrameworkPropertyMetadata())
    Public Shared ReadOnly AvailableSpaceProperty As DependencyProperty = AvailableSpacePropertyKey.DependencyProperty

    Public Shared Sub SetCalculateAvailableSpace(ByVal dp As DependencyObject, ByVal value As Boolean)
        dp.SetValue(CronoRibbonControl.CalculateAvailableSpaceProperty, value)
    End Sub
    <AttachedPropertyBrowsableForChildren> _
    Public Shared Function GetCalculateAvailableSpace(ByVal dp As DependencyObject) As Boolean
        Return CBool(dp.GetValue(CronoRibbonControl.CalculateAvailableSpaceProperty))
    End Function
    <AttachedPropertyBrowsableForChildren()> _
    Public Shared Function GetAvailableSpace(ByVal dp As DependencyObject) As Double
        Return CDbl(dp.GetValue(CronoRibbonControl.AvailableSpaceProperty))
    End Function

    Public Sub New()
        _ElementsToCalculateAvailableSpace = New List(Of DependencyObject)()
    End Sub

    Private Shared Sub OnCalculateAvailableSpaceAttachedPropertyChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        If d IsNot Nothing Then
            ' If no ribbon can be found yet, for example because the element is not in the tree,
            ' nothing is registered and the element never receives AvailableSpace.
            Dim ribbonControl As CronoRibbonControl = d.FindRibbon()
            If ribbonControl IsNot Nothing Then
                If CBool(e.NewValue) Then
                    ribbonControl.ElementsToCalculateAvailableSpace.Add(d)
                    ribbonControl.CalculateChildAvailableSpace(d)
                Else
                    If ribbonControl.ElementsToCalculateAvailableSpace.Contains(d) Then
                        ribbonControl.ElementsToCalculateAvailableSpace.Remove(d)
                    End If
                End If
            End If
        End If
    End Sub

    Public Overrides Sub OnApplyTemplate()
        ' Before the base template is applied, an empty ControlTemplate is added to
        ' PART_DefaultRibbon's resources under the ReduceLevelTemplate theme key. Lookups of that
        ' key within this element then resolve to the empty template.
        Dim lRibbon As FrameworkElement = Template.FindName("PART_DefaultRibbon", Me)
        If lRibbon IsNot Nothing Then
            Dim emptyTemplate As ControlTemplate = New ControlTemplate
            lRibbon.Resources.Add(New RibbonThemeKeyExtension() With {.ResourceKey = RibbonThemeKeys.ReduceLevelTemplate, .IsThemeIndependent = True}, emptyTemplate)
        End If
        MyBase.OnApplyTemplate()
    End Sub

    Private _ElementsToCalculateAvailableSpace As List(Of DependencyObject)

    Private ReadOnly Property ElementsToCalculateAvailableSpace As List(Of DependencyObject)
        Get
            Return _ElementsToCalculateAvailableSpace
        End Get
    End Property

    ''' <summary>
    ''' Both a child's size change and the ribbon's own size change can alter the free width, so
    ''' each one recomputes AvailableSpace for every registered element.
    ''' </summary>
    Protected Overrides Sub OnChildDesiredSizeChanged(ByVal child As UIElement)
        MyBase.OnChildDesiredSizeChanged(child)
        CalculateChildrenAvailableSize()
    End Sub

    Protected Overrides Sub OnRenderSizeChanged(ByVal sizeInfo As SizeChangedInfo)
        MyBase.OnRenderSizeChanged(sizeInfo)
        CalculateChildrenAvailableSize()
    End Sub

    Private Sub CalculateChildrenAvailableSize()
        For Each ele In Me.ElementsToCalculateAvailableSpace
            CalculateChildAvailableSpace(ele)
        Next
    End Sub

    Private Sub CalculateChildAvailableSpace(ByVal child As DependencyObject)
        ' The work is posted at Render priority rather than done at once, so ActualWidth and
        ' DesiredSize values come from a completed layout.
        Dispatcher.BeginInvoke(New Action(Sub()

                                   Dim page As RibbonPageGroupControl
                                   If TypeOf (child) Is RibbonPageGroupControl Then
                                       page = child
                                   Else
                                       page = ExtensionesDeDependencyObject.VisualTreeAncestor(Of RibbonPageGroupControl)(child)
                                   End If

                                   If page IsNot Nothing Then
                                       Dim paddingCorrection As Double = 0
                                       ' The correction is the group's width beyond the element
                                       ' itself. For example, an element 200 wide in a group 250
                                       ' wide adds 50. It stays 0 when the element is not a
                                       ' FrameworkElement, the group has no width yet, or the
                                       ' element fills the group.
                                       If TypeOf (child) Is FrameworkElement AndAlso page.ActualWidth > 0 AndAlso page.ActualWidth > DirectCast(child, FrameworkElement).ActualWidth Then
                                           paddingCorrection = page.ActualWidth - DirectCast(child, FrameworkElement).ActualWidth
                                       End If
                                       ' A group shown in a popup is swapped for its owning group,
                                       ' so the sibling groups are measured on the ribbon page
                                       ' itself. The padding was already taken from the popup
                                       ' group.
                                       If TypeOf (page) Is RibbonPageGroupInPopupControl Then
                                           page = (CType(page, RibbonPageGroupInPopupControl)).Owner
                                       End If

                                       Dim groupsWidth As Integer = 0
                                       If TypeOf page Is RibbonPageGroupControl Then
                                           ' Collapsed sibling groups contribute their desired
                                           ' size and expanded ones their actual width, and the
                                           ' element's own group is skipped.
                                           For Each h In page.PageGroupsControl.VisualTreeChilds(Of RibbonPageGroupControl)
                                               If h IsNot page Then groupsWidth += IIf(h.IsCollapsed, CType(h, UIElement).DesiredSize.Width, h.ActualWidth)
                                           Next
                                       End If
                                       ' For example, with a ribbon 1000 wide, sibling groups of
                                       ' 300 and 200 and a padding correction of 50, occupied is
                                       ' 570 and AvailableSpace is 430. Results below zero are
                                       ' stored as 0.
                                       Dim occuped = groupsWidth + paddingCorrection + 20
                                       Dim availableSpace As Double = ActualWidth - occuped
                                       child.SetValue(AvailableSpacePropertyKey, Math.Max(0, availableSpace))

                                   End If

                               End Sub), DispatcherPriority.Render)

    End Sub

End Class
End Namespace

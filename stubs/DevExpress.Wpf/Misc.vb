' Stand-in for DevExpress.Xpf.NavBar, DevExpress.Xpf.WindowsUI, DevExpress.Xpf.Gantt and the Bars gallery (DevExpress WPF): plain WPF items controls and a Gantt data model.
Imports System.Windows.Markup
Imports DevExpress.Xpf.Core.Native

Namespace DevExpress.Xpf.NavBar
  ''' <summary>A navigation bar of collapsible groups (shown one under the other).</summary>
  <ContentProperty("Groups")>
  Public Class NavBarControl
    Inherits ItemsControl
    Public ReadOnly Property Groups As ItemCollection
      Get
        Return Items
      End Get
    End Property
    Public Property View As NavBarViewBase
  End Class
  Public Class NavBarViewBase
    Inherits DependencyObject
  End Class
  Public Class SideBarView
    Inherits NavBarViewBase
  End Class
  Public Enum DisplaySource
    Items
    Content
  End Enum
  ''' <summary>A group of a navigation bar: a header that expands its content.</summary>
  Public Class NavBarGroup
    Inherits Expander
    Public Property DisplaySource As DisplaySource
    Public Sub New()
      IsExpanded = True
    End Sub
  End Class
End Namespace

Namespace DevExpress.Xpf.WindowsUI
  ''' <summary>A tabbed page view: a selector of PageViewItems.</summary>
  Public Class PageView
    Inherits TabControl
    Protected Overrides Function GetContainerForItemOverride() As DependencyObject
      Return New PageViewItem()
    End Function
    Protected Overrides Function IsItemItsOwnContainerOverride(item As Object) As Boolean
      Return TypeOf item Is PageViewItem
    End Function
  End Class
  Public Class PageViewItem
    Inherits TabItem
  End Class
End Namespace

Namespace DevExpress.Xpf.Bars
  ''' <summary>A gallery of items (in ribbons and menus).</summary>
  Public Class GalleryControl
    Inherits ItemsControl
  End Class
End Namespace

Namespace DevExpress.Xpf.Gantt
  ''' <summary>A time span between two moments.</summary>
  Public Structure TimeSpanRange
    Public Sub New(start As TimeSpan, [end] As TimeSpan)
      Me.Start = start
      Me.End = [end]
    End Sub
    Public ReadOnly Property Start As TimeSpan
    Public ReadOnly Property [End] As TimeSpan
  End Structure

  ''' <summary>Gantt options of a view: which fields hold the task name, start and finish, and the zoom (time shown per 100 pixels).</summary>
  Public Class GanttView
    Inherits DevExpress.Xpf.Grid.TreeListView
    Public Property NameMapping As String
    Public Property StartDateMapping As String
    Public Property FinishDateMapping As String
    Public Property Zoom As TimeSpan = TimeSpan.FromDays(1)
    Public Property ZoomRange As New TimeSpanRange(TimeSpan.FromSeconds(1), TimeSpan.FromDays(3650))

    ''' <summary>The earliest start and latest finish of the tasks.</summary>
    Public Function DataSpan() As (Start As Date, Finish As Date)?
      Dim dc = DataControl
      If dc Is Nothing OrElse dc.VisibleRowCount = 0 OrElse String.IsNullOrEmpty(StartDateMapping) OrElse String.IsNullOrEmpty(FinishDateMapping) Then Return Nothing
      Dim starts As New List(Of Date)
      Dim finishes As New List(Of Date)
      For h = 0 To dc.VisibleRowCount - 1
        Dim s = dc.GetCellValue(h, StartDateMapping)
        Dim f = dc.GetCellValue(h, FinishDateMapping)
        If TypeOf s Is Date Then starts.Add(CDate(s))
        If TypeOf f Is Date Then finishes.Add(CDate(f))
      Next
      If starts.Count = 0 OrElse finishes.Count = 0 Then Return Nothing
      Return (starts.Min(), finishes.Max())
    End Function

    ''' <summary>Sets Zoom so that all tasks fit the view's width less the given pixels (kept within ZoomRange).</summary>
    Public Sub FitDataToWidth(margin As Double)
      Dim span = DataSpan()
      If Not span.HasValue Then Return
      Dim width = Math.Max(1.0, If(ActualWidth > 0, ActualWidth, 800) - margin)
      Dim ticks = CLng((span.Value.Finish - span.Value.Start).Ticks * 100.0 / width)
      Dim z = TimeSpan.FromTicks(Math.Max(1, ticks))
      If z < ZoomRange.Start Then z = ZoomRange.Start
      If z > ZoomRange.End Then z = ZoomRange.End
      Zoom = z
    End Sub
  End Class

  ''' <summary>The Gantt control: a tree list of tasks with a GanttView.</summary>
  Public Class GanttControl
    Inherits DevExpress.Xpf.Grid.TreeListControl
    Public Shadows Property View As GanttView
      Get
        Return TryCast(MyBase.View, GanttView)
      End Get
      Set(value As GanttView)
        MyBase.View = value
      End Set
    End Property
    Public Sub New()
      MyBase.View = New GanttView()
    End Sub
  End Class

  Public Class GanttScrollBarContainer
    Inherits ContentControl
  End Class
End Namespace

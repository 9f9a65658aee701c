' Stand-in for MindFusion.Diagramming.Wpf (MindFusion Diagramming for WPF): a diagram on Canvas with nodes and links placed by their bounds, zoom and scroll, selection, node events and link factory.
Imports System.Windows.Markup
Imports System.Windows.Shapes

Namespace MindFusion.Diagramming.Wpf

  Public Enum ArrowHeads
    None
    Triangle
    Arrow
  End Enum
  Public Enum Anchoring
    Ignore
    Keep
    Reassign
  End Enum

  ''' <summary>An item of a diagram (node or link).</summary>
  Public MustInherit Class DiagramItem
    Inherits Control
    Public Property Brush As Brush
    Public Property Stroke As Brush
    Public Property StrokeThickness As Double = 1
    Public Property StrokeDashStyle As DashStyle
    Public Property Text As String
    Public Property TextBrush As Brush
    Public Property TextAlignment As TextAlignment
    Public Property Selected As Boolean
    ''' <summary>The diagram that holds this item.</summary>
    Public Property Parent As Diagram
  End Class

  ''' <summary>A node placed at Bounds, with its incoming and outgoing links.</summary>
  Public Class DiagramNode
    Inherits DiagramItem
    Private _Bounds As Rect
    Public Property Bounds As Rect
      Get
        Return _Bounds
      End Get
      Set(value As Rect)
        _Bounds = value
        Canvas.SetLeft(Me, value.X)
        Canvas.SetTop(Me, value.Y)
        Width = value.Width
        Height = value.Height
        For Each l In IncomingLinks.Concat(OutgoingLinks)
          l.UpdatePoints()
        Next
      End Set
    End Property
    Public ReadOnly Property IncomingLinks As New List(Of DiagramLink)
    Public ReadOnly Property OutgoingLinks As New List(Of DiagramLink)
    Public Property Expandable As Boolean
    Public Function GetCenter() As Point
      Return New Point(_Bounds.X + _Bounds.Width / 2, _Bounds.Y + _Bounds.Height / 2)
    End Function
  End Class

  ''' <summary>A node whose look is a data template (with the node as data).</summary>
  Public Class TemplatedNode
    Inherits DiagramNode
    Private _Template As DataTemplate
    Public Shadows Property Template As DataTemplate
      Get
        Return _Template
      End Get
      Set(value As DataTemplate)
        _Template = value
        ' The node shows the data template with itself as the data.
        Dim presenter As New FrameworkElementFactory(GetType(ContentPresenter))
        presenter.SetValue(ContentPresenter.ContentTemplateProperty, value)
        presenter.SetBinding(ContentPresenter.ContentProperty, New Data.Binding() With {.RelativeSource = Data.RelativeSource.TemplatedParent})
        MyBase.Template = New ControlTemplate(GetType(TemplatedNode)) With {.VisualTree = presenter}
      End Set
    End Property
  End Class


  ''' <summary>A link from an origin node to a destination node, drawn as a line between their centres.</summary>
  Public Class DiagramLink
    Inherits DiagramItem
    Public Sub New()
    End Sub
    Public Sub New(parent As Diagram, origin As DiagramNode, destination As DiagramNode)
      Me.Parent = parent
      Me.Origin = origin
      Me.Destination = destination
      origin?.OutgoingLinks.Add(Me)
      destination?.IncomingLinks.Add(Me)
      UpdatePoints()
    End Sub
    Public Property Origin As DiagramNode
    Public Property Destination As DiagramNode
    Public Property HeadShape As ArrowHeads = ArrowHeads.Triangle
    Public Property HeadShapeSize As Double = 5
    Public Property HeadStroke As Brush
    Public Property Dynamic As Boolean
    Public Property RetainForm As Boolean
    Public Property StartPoint As Point
    Public Property EndPoint As Point
    Friend Sub UpdatePoints()
      If Origin IsNot Nothing Then StartPoint = Origin.GetCenter()
      If Destination IsNot Nothing Then EndPoint = Destination.GetCenter()
      Line?.SetValue(System.Windows.Shapes.Line.X1Property, StartPoint.X)
      Line?.SetValue(System.Windows.Shapes.Line.Y1Property, StartPoint.Y)
      Line?.SetValue(System.Windows.Shapes.Line.X2Property, EndPoint.X)
      Line?.SetValue(System.Windows.Shapes.Line.Y2Property, EndPoint.Y)
    End Sub
    Friend Property Line As Line
  End Class

  Public Class NodeEventArgs
    Inherits EventArgs
    Public Sub New(node As DiagramNode)
      Me.Node = node
    End Sub
    Public ReadOnly Property Node As DiagramNode
  End Class

  ''' <summary>Creates items of a diagram.</summary>
  Public Class Factory
    Private ReadOnly Diagram As Diagram
    Friend Sub New(diagram As Diagram)
      Me.Diagram = diagram
    End Sub
    Public Function CreateDiagramLink(origin As DiagramNode, destination As DiagramNode) As DiagramLink
      Dim link As New DiagramLink(Diagram, origin, destination)
      Diagram.Links.Add(link)
      Return link
    End Function
  End Class

  ''' <summary>The diagram: a canvas of nodes and links, with zoom (percent), scroll position and selection.</summary>
  Public Class Diagram
    Inherits Canvas
    Public Event NodeDoubleClicked As EventHandler(Of NodeEventArgs)
    Public Event SelectionChanged As EventHandler

    Public Sub New()
      Factory = New Factory(Me)
      AddHandler Nodes.CollectionChanged, Sub(s, e) OnItemsChanged(e)
      AddHandler Links.CollectionChanged, Sub(s, e) OnItemsChanged(e)
      AddHandler SelectedItems.CollectionChanged, Sub() RaiseEvent SelectionChanged(Me, EventArgs.Empty)
      RenderTransform = Scale
    End Sub

    Public ReadOnly Property Factory As Factory
    Public ReadOnly Property Nodes As New ObservableCollection(Of DiagramNode)
    Public ReadOnly Property Links As New ObservableCollection(Of DiagramLink)
    Public ReadOnly Property SelectedItems As New ObservableCollection(Of DiagramItem)
    ''' <summary>
    ''' In this stub, Items is only a read-only view of the nodes followed by the links, so items
    ''' can be added only through Nodes or Links; in the library, Items is a collection that items
    ''' can be added to.
    ''' </summary>
    Public ReadOnly Property Items As IEnumerable(Of DiagramItem)
      Get
        Return Nodes.Cast(Of DiagramItem).Concat(Links)
      End Get
    End Property
    Public Property Bounds As New Rect(0, 0, 800, 600)
    Public Property ScrollX As Double
    Public Property ScrollY As Double
    Private ReadOnly Scale As New ScaleTransform(1, 1)
    Private _ZoomFactor As Double = 100

    ''' <summary>The zoom in percent.</summary>
    Public Property ZoomFactor As Double
      Get
        Return _ZoomFactor
      End Get
      Set(value As Double)
        _ZoomFactor = Math.Max(1, value)
        Scale.ScaleX = _ZoomFactor / 100
        Scale.ScaleY = _ZoomFactor / 100
      End Set
    End Property

    Private Sub OnItemsChanged(e As Specialized.NotifyCollectionChangedEventArgs)
      If e.OldItems IsNot Nothing Then
        For Each i As DiagramItem In e.OldItems
          If TypeOf i Is DiagramLink Then
            Dim l = DirectCast(i, DiagramLink)
            l.Origin?.OutgoingLinks.Remove(l)
            l.Destination?.IncomingLinks.Remove(l)
            If l.Line IsNot Nothing Then Children.Remove(l.Line)
          End If
          Children.Remove(i)
          SelectedItems.Remove(i)
        Next
      End If
      If e.NewItems IsNot Nothing Then
        For Each i As DiagramItem In e.NewItems
          i.Parent = Me
          If TypeOf i Is DiagramLink Then
            Dim l = DirectCast(i, DiagramLink)
            ' The line takes Stroke and StrokeThickness only once, when the link is added, and
            ' draws no arrowhead, so HeadShape, HeadShapeSize, HeadStroke and StrokeDashStyle have
            ' no effect in this stub; the library draws the link's head shape and follows later
            ' changes to the link's appearance.
            l.Line = New Line With {.Stroke = If(l.Stroke, Brushes.Black), .StrokeThickness = l.StrokeThickness}
            l.UpdatePoints()
            Children.Insert(0, l.Line)
          Else
            Children.Add(i)
          End If
        Next
      End If
    End Sub

    ''' <summary>The node under a point of the diagram, if any.</summary>
    Public Function GetNodeAt(pt As Point) As DiagramNode
      Return Nodes.LastOrDefault(Function(n) n.Bounds.Contains(pt))
    End Function

    Protected Overrides Sub OnMouseLeftButtonDown(e As MouseButtonEventArgs)
      MyBase.OnMouseLeftButtonDown(e)
      Dim node = GetNodeAt(ClientToDoc(e.GetPosition(Me)))
      If node Is Nothing Then Return
      If e.ClickCount = 2 Then
        RaiseEvent NodeDoubleClicked(Me, New NodeEventArgs(node))
      Else
        SelectedItems.Clear()
        SelectedItems.Add(node)
      End If
    End Sub

    ''' <summary>Converts a point of the control to diagram coordinates (through zoom and scroll).</summary>
    Public Function ClientToDoc(pt As Point) As Point
      Dim z = ZoomFactor / 100
      Return New Point(pt.X / z + ScrollX, pt.Y / z + ScrollY)
    End Function
    Public Sub ScrollTo(pt As Point)
      ScrollX = pt.X
      ScrollY = pt.Y
      RenderTransform = New TransformGroup With {.Children = New TransformCollection From {New TranslateTransform(-ScrollX, -ScrollY), Scale}}
    End Sub

    ''' <summary>The rectangle that holds all nodes.</summary>
    Public Function GetContentBounds() As Rect
      If Nodes.Count = 0 Then Return Rect.Empty
      Dim r = Nodes(0).Bounds
      For Each n In Nodes.Skip(1)
        r.Union(n.Bounds)
      Next
      Return r
    End Function

    ''' <summary>Makes the diagram bounds the nodes' extent plus a margin.</summary>
    Public Sub ResizeToFitItems(margin As Double)
      Dim r = GetContentBounds()
      If r.IsEmpty Then Return
      Bounds = New Rect(0, 0, r.Right + margin, r.Bottom + margin)
      Width = Bounds.Width
      Height = Bounds.Height
    End Sub

    ''' <summary>Sets the zoom so the nodes fit the space the diagram has.</summary>
    Public Sub ZoomToFit()
      Dim r = GetContentBounds()
      Dim parent = TryCast(VisualTreeHelper.GetParent(Me), FrameworkElement)
      Dim w = If(parent?.ActualWidth, ActualWidth)
      Dim h = If(parent?.ActualHeight, ActualHeight)
      If r.IsEmpty OrElse w <= 0 OrElse h <= 0 OrElse r.Right <= 0 OrElse r.Bottom <= 0 Then Return
      ZoomFactor = Math.Min(w / r.Right, h / r.Bottom) * 100
    End Sub

  End Class

End Namespace

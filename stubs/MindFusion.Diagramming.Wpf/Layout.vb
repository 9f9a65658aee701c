' Stand-in for MindFusion.Diagramming.Wpf.Layout (MindFusion Diagramming for WPF): tree and layered arrangement of diagram nodes.
Namespace MindFusion.Diagramming.Wpf.Layout

  Public Enum TreeLayoutType
    Centered
  End Enum
  Public Enum TreeLayoutDirections
    TopToBottom
    BottomToTop
    LeftToRight
    RightToLeft
  End Enum
  Public Enum TreeLayoutBalance
    Balanced
  End Enum

  ''' <summary>Places the nodes of a diagram.</summary>
  Public MustInherit Class Layout
    Public Property Root As DiagramNode
    Public Property GrowToFit As Boolean
    Public Property LevelDistance As Double = 60
    Public Property NodeDistance As Double = 30
    Public Property Anchoring As Anchoring
    Public MustOverride Function Arrange(diagram As Diagram) As Boolean

    ''' <summary>Levels of nodes reached from the root by links (either way), unreached nodes last.</summary>
    Protected Function BuildLevels(diagram As Diagram, followIncoming As Boolean) As List(Of List(Of DiagramNode))
      Dim levels As New List(Of List(Of DiagramNode))
      Dim seen As New HashSet(Of DiagramNode)
      Dim first = If(Root, diagram.Nodes.FirstOrDefault())
      If first Is Nothing Then Return levels
      Dim current As New List(Of DiagramNode) From {first}
      seen.Add(first)
      While current.Count > 0
        levels.Add(current)
        Dim nextLevel As New List(Of DiagramNode)
        For Each n In current
          Dim neighbours = n.OutgoingLinks.Select(Function(l) l.Destination)
          If followIncoming Then neighbours = neighbours.Concat(n.IncomingLinks.Select(Function(l) l.Origin))
          For Each c In neighbours
            If c IsNot Nothing AndAlso seen.Add(c) Then nextLevel.Add(c)
          Next
        Next
        current = nextLevel
      End While
      Dim rest = diagram.Nodes.Where(Function(n) Not seen.Contains(n)).ToList()
      If rest.Count > 0 Then levels.Add(rest)
      Return levels
    End Function

    ''' <summary>Places each level on a row (or column), centred on the widest level.</summary>
    Protected Sub PlaceLevels(levels As List(Of List(Of DiagramNode)), horizontal As Boolean, reverse As Boolean)
      Dim extent = Function(n As DiagramNode) If(horizontal, n.Bounds.Height, n.Bounds.Width)
      Dim depth = Function(n As DiagramNode) If(horizontal, n.Bounds.Width, n.Bounds.Height)
      Dim widths = levels.Select(Function(l) l.Sum(Function(n) extent(n)) + NodeDistance * Math.Max(0, l.Count - 1)).ToList()
      Dim maxWidth = widths.DefaultIfEmpty(0).Max()
      Dim order = If(reverse, Enumerable.Range(0, levels.Count).Reverse().ToList(), Enumerable.Range(0, levels.Count).ToList())
      Dim pos = 0.0
      For Each i In order
        Dim lvl = levels(i)
        Dim across = (maxWidth - widths(i)) / 2
        Dim levelDepth = lvl.Select(Function(n) depth(n)).DefaultIfEmpty(0).Max()
        For Each n In lvl
          n.Bounds = If(horizontal, New Rect(pos, across, n.Bounds.Width, n.Bounds.Height), New Rect(across, pos, n.Bounds.Width, n.Bounds.Height))
          across += extent(n) + NodeDistance
        Next
        pos += levelDepth + LevelDistance
      Next
    End Sub
  End Class

  ''' <summary>A tree from Root along outgoing links, one level per row or column.</summary>
  Public Class TreeLayout
    Inherits Layout
    Public Property Type As TreeLayoutType
    Public Property Direction As TreeLayoutDirections
    Public Property Balance As TreeLayoutBalance
    ''' <summary>
    ''' Type and Balance are ignored in this stub, and every level is centred on the widest level.
    ''' This is unlike the library's tree layout, which places children relative to their own
    ''' parent.
    ''' </summary>
    Public Overrides Function Arrange(diagram As Diagram) As Boolean
      Dim levels = BuildLevels(diagram, False)
      If levels.Count = 0 Then Return False
      PlaceLevels(levels, Direction = TreeLayoutDirections.LeftToRight OrElse Direction = TreeLayoutDirections.RightToLeft,
                  Direction = TreeLayoutDirections.BottomToTop OrElse Direction = TreeLayoutDirections.RightToLeft)
      If GrowToFit Then diagram.ResizeToFitItems(NodeDistance)
      Return True
    End Function
  End Class

  ''' <summary>For graphs (nodes with several parents): layers by link distance from Root, following links both ways.</summary>
  Public Class AnnealLayout
    Inherits Layout
    ''' <summary>
    ''' This stub puts nodes in layers by link distance from Root. This is unlike the library's
    ''' AnnealLayout, which places nodes by simulated annealing.
    ''' </summary>
    Public Overrides Function Arrange(diagram As Diagram) As Boolean
      Dim levels = BuildLevels(diagram, True)
      If levels.Count = 0 Then Return False
      PlaceLevels(levels, False, False)
      If GrowToFit Then diagram.ResizeToFitItems(NodeDistance)
      Return True
    End Function
  End Class

End Namespace

Imports System.Collections.Specialized
Imports MindFusion.Diagramming.Wpf
Imports ValmeZo

Namespace Controls
''' <summary>
''' A diagram drawn from a first node: RootNode (a node that loads its children, e.g. a table of a
''' data model) or, when SqlDiagram is set, the node CreateFirstNode makes for that SQL diagram. The
''' first node adds its children and links, and the layout is arranged; UpdateDiagramView draws it
''' again after the model changed.
''' </summary>
Public Class DiagramView
    Inherits Diagram

    Public Shared ReadOnly RootNodeProperty As DependencyProperty = DependencyProperty.Register("RootNode", GetType(DiagramNode), GetType(DiagramView), New FrameworkPropertyMetadata(Nothing, Sub(d, e) DirectCast(d, DiagramView).UpdateDiagramView()))
    Public Shared ReadOnly SqlDiagramProperty As DependencyProperty = DependencyProperty.Register("SqlDiagram", GetType(IDiagram), GetType(DiagramView), New FrameworkPropertyMetadata(Nothing, Sub(d, e) DirectCast(d, DiagramView).BuildDiagram()))

    ''' <summary>The selection changed; CurrentSelection holds the items selected now.</summary>
    Public Shadows Event SelectionChanged As EventHandler(Of SelectionChangedEventArgs)

    Public Class SelectionChangedEventArgs
        Inherits EventArgs

        Public Sub New(currentSelection As IEnumerable(Of DiagramItem))
            Me.CurrentSelection = currentSelection
        End Sub

        Public ReadOnly Property CurrentSelection As IEnumerable(Of DiagramItem)
    End Class

    Public Sub New()
        AddHandler SelectedItems.CollectionChanged, Sub(s As Object, e As NotifyCollectionChangedEventArgs) RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs(SelectedItems.ToList))
    End Sub

    Public Property RootNode As DiagramNode
        Get
            Return GetValue(RootNodeProperty)
        End Get
        Set(value As DiagramNode)
            SetValue(RootNodeProperty, value)
        End Set
    End Property

    Public Property SqlDiagram As IDiagram
        Get
            Return GetValue(SqlDiagramProperty)
        End Get
        Set(value As IDiagram)
            SetValue(SqlDiagramProperty, value)
        End Set
    End Property

    ''' <summary>The joins drawn: those the links stand for.</summary>
    Public ReadOnly Property AllJoins As IEnumerable(Of JoinBase)
        Get
            Return Links.Select(Function(l) l.Tag).OfType(Of JoinBase).ToList
        End Get
    End Property

    Protected Overridable Function CanBuildDiagram() As Boolean
        Return SqlDiagram IsNot Nothing
    End Function

    Protected Overridable Function CreateFirstNode() As DiagramNodeBase
        Return New DiagramNodeBase(SqlDiagram, Me)
    End Function

    ''' <summary>Draws SqlDiagram from its first node (nothing when it cannot be built).</summary>
    Public Sub BuildDiagram()
        RootNode = If(CanBuildDiagram(), CreateFirstNode(), Nothing)
    End Sub

    ''' <summary>Draws the diagram again from RootNode.</summary>
    Public Sub UpdateDiagramView()
        SelectedItems.Clear()
        Links.Clear()
        Nodes.Clear()
        Dim root = TryCast(RootNode, IMindFusionDiagramNode)
        If root Is Nothing Then Return
        Me.AddNodo(root)
        Me.ActualizarLayout()
    End Sub
End Class
End Namespace

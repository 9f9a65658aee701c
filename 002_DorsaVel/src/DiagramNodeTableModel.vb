Imports MindFusion.Diagramming.Wpf
Imports ValmeZo

''' <summary>
''' The diagram node of a table of a data model (<see cref="EntityDiagram"/>): its name in a box,
''' red for the table the diagram starts from, blue for the tables joined to it; its children are the
''' tables joining to it, made by ChildrenBuilder and linked to it.
''' </summary>
Public Class DiagramNodeTableModel
    Inherits TemplatedNode
    Implements IMindFusionDiagramNode

    Private Shared ReadOnly RootBrush As New SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 100, 74))
    Private Shared ReadOnly ChildBrush As New SolidColorBrush(System.Windows.Media.Color.FromRgb(172, 205, 255))

    Public Sub New(entity As EntityDiagram)
        Me.EntityDiagram = entity
        Me.ChildrenBuilder = Function(child) New DiagramNodeTableModel(child)
        Template = Plantilla()
        Bounds = New Rect(0, 0, 150, 60)
        Text = entity.TableIdentifier?.FullName
        Brush = If(entity.ParentNode Is Nothing, RootBrush, ChildBrush)
        TextBrush = System.Windows.Media.Brushes.Black
        AddHandler entity.DiagramChanged, Sub() DiagramView?.UpdateDiagramView()
    End Sub

    Public ReadOnly Property EntityDiagram As EntityDiagram

    Public ReadOnly Property DataModel As IDataModel
        Get
            Return EntityDiagram.DataModel
        End Get
    End Property

    ''' <summary>Makes the node of a child entity.</summary>
    Protected Property ChildrenBuilder As Func(Of EntityDiagram, DiagramNodeTableModel)

    ''' <summary>The view that shows this node.</summary>
    Public ReadOnly Property DiagramView As Controls.DiagramView
        Get
            Return TryCast(Parent, Controls.DiagramView)
        End Get
    End Property

    Private Shared Function Plantilla() As DataTemplate
        Dim borde As New FrameworkElementFactory(GetType(Border))
        borde.SetBinding(Border.BackgroundProperty, New Binding(NameOf(Brush)))
        borde.SetValue(Border.BorderBrushProperty, System.Windows.Media.Brushes.Black)
        borde.SetValue(Border.BorderThicknessProperty, New Thickness(1))
        borde.SetValue(Border.CornerRadiusProperty, New CornerRadius(3))
        Dim texto As New FrameworkElementFactory(GetType(TextBlock))
        texto.SetBinding(TextBlock.TextProperty, New Binding(NameOf(Text)))
        texto.SetValue(TextBlock.TextWrappingProperty, TextWrapping.Wrap)
        texto.SetValue(TextBlock.TextAlignmentProperty, TextAlignment.Center)
        texto.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)
        texto.SetValue(FrameworkElement.MarginProperty, New Thickness(4))
        texto.SetValue(TextBlock.FontWeightProperty, FontWeights.DemiBold)
        borde.AppendChild(texto)
        Return New DataTemplate With {.VisualTree = borde}
    End Function

    Public Overridable Sub CargarHijos() Implements IMindFusionDiagramNode.CargarHijos
        Dim diagram = Parent
        If diagram Is Nothing Then Return
        For Each child In EntityDiagram.Children
            Dim node = ChildrenBuilder(child)
            diagram.AddNodo(node)
            diagram.Factory.CreateDiagramLink(Me, node)
        Next
    End Sub
End Class

' Extension methods for a MindFusion WPF Diagram that add nodes and then load their children, pick
' and run an automatic layout, fit the diagram's size and zoom to its content and its scroll
' viewer, and zoom with Ctrl plus the mouse wheel around the pointer. ActualizarLayout ends by
' calling ResizeDiagram, so every re-layout is followed by a size and zoom fit.
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports MindFusion.Diagramming.Wpf
Imports MindFusion.Diagramming.Wpf.Layout

Public Module ExtensionesDeMindFusionDiagram

    <Extension()>
    Public Sub AddNodo(diagrama As Diagram, dsf As IMindFusionDiagramNode)
        ' The node is added to the diagram before CargarHijos runs, so children are loaded with
        ' the parent already in the diagram.
        diagrama.Nodes.Add(TryCast(dsf, UIElement))
        dsf.CargarHijos()
    End Sub

    <Extension()>
    Public Function AvoidRepeatTables(diagram As Diagram) As Boolean
        Return Behaviors.DiagramAttachedProperties.GetAvoidRepeatSameTable(diagram)
    End Function

    <Extension()> _
    Public Sub ActualizarLayout(diagrama As Diagram)
        ' An empty diagram is left untouched, because both layouts need Nodes(0) as their root.
        If diagrama.Nodes.Count > 0 Then
            ' A node with more than one incoming link means the graph is not a tree, so the anneal
            ' layout is used; otherwise a centered, balanced, top-to-bottom tree is rooted at the
            ' first node added.
            Dim nodosHermanos = diagrama.Nodes.Any(Function(node) node.IncomingLinks.Count > 1)
            Dim diagramLayout As MindFusion.Diagramming.Wpf.Layout.Layout

            If nodosHermanos Then
                ' Si tengo nodos hermanos el layout anniel no es posible colocarlos horizontalmente.
                diagramLayout = New AnnealLayout With {
                    .Root = diagrama.Nodes(0)
                }
            Else

                diagramLayout = New TreeLayout With {
                    .Type = TreeLayoutType.Centered,
                    .Root = diagrama.Nodes(0),
                    .Direction = TreeLayoutDirections.TopToBottom,
                    .Balance = TreeLayoutBalance.Balanced,
                    .Anchoring = MindFusion.Diagramming.Wpf.Anchoring.Reassign
                }
            End If

            ' GrowToFit lets the layout enlarge the diagram; ResizeDiagram then shrinks it back to
            ' the items and sets the zoom.
            diagramLayout.GrowToFit = True
            diagramLayout.Arrange(diagrama)
            diagrama.ResizeDiagram
        End If
    End Sub

    <Extension()>
    Public Sub ResizeDiagram(diagrama As Diagram)
        ' The bounds shrink to the items with no margin before the zoom decision, so scroll bar
        ' visibility reflects only the content.
        diagrama.ResizeToFitItems(0)

        Dim parentScrollViewer = diagrama.VisualTreeAncestor(Of ScrollViewer)
        ' Zoom-to-fit runs when the zoom is already below 100 or the parent ScrollViewer shows a
        ' scroll bar, and is capped at 100 so fitting never enlarges the content; otherwise the
        ' zoom resets to 100.
        If diagrama.ZoomFactor < 100 OrElse parentScrollViewer IsNot Nothing AndAlso (parentScrollViewer.ComputedVerticalScrollBarVisibility = Visibility.Visible Or parentScrollViewer.ComputedHorizontalScrollBarVisibility = Visibility.Visible) Then
            diagrama.ZoomToFit()
            If diagrama.ZoomFactor > 100 Then
                diagrama.ZoomFactor = 100
            End If
        Else
            diagrama.ZoomFactor = 100
        End If
    End Sub

    <Extension()> _
    Public Sub OnMouseWheel(diagrama As Diagram, sender As Object, e As MouseWheelEventArgs)
        ' Without Control the event stays unhandled, so normal wheel scrolling goes on.
        If Common.Device.IsControlKeyDown Then
            Dim mousePosition = e.GetPosition(sender)
            ' The document point under the pointer is taken before the zoom changes, so it can be
            ' kept in place afterwards.
            Dim translatedPoint As Point = diagrama.ClientToDoc(mousePosition)

            ' One wheel notch (Delta 120) changes the zoom by 2, for example 100 to 102 scrolling
            ' up or 100 to 98 scrolling down, with a floor of 1.
            Dim zoom As Double = diagrama.ZoomFactor + e.Delta / 60.0F
            diagrama.ZoomFactor = IIf(zoom >= 1, zoom, 1)

            '' Translate the point to avoid zoom out effect
            Dim p2 As Point = diagrama.ClientToDoc(e.GetPosition(sender))
            ' The scroll offset moves by the gap between the document points under the pointer
            ' before and after zooming, so the same point stays under the cursor; each axis is
            ' clamped at zero.
            Dim translateX As Single = CSng(translatedPoint.X - p2.X)
            Dim translateY As Single = CSng(translatedPoint.Y - p2.Y)
            diagrama.ScrollTo(New Point(If(diagrama.ScrollX + translateX < 0, 0, diagrama.ScrollX + translateX), If(diagrama.ScrollY + translateY < 0, 0, diagrama.ScrollY + translateY)))

            e.Handled = True
        End If
    End Sub

End Module

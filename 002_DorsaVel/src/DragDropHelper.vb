' Starts and tracks WPF drag-and-drop operations from one element, and can show a half-transparent
' adorner that follows the cursor across the host window. A press recorded by
' PreviewMouseLeftButtonDown arms the helper. Callers poll CanDoDragDrop from their mouse-move
' handlers, then call a DoDragDrop or DoMultiDragDrop overload. Every overload builds a DataObject
' and passes it to DoDragDrop(DataObject, Object). The dragged object sits in a shared field for
' the whole blocking drag, so drop handlers elsewhere can read it, and one drag is tracked per
' process at a time.
Imports System.Collections
Imports DevExpress.Xpf.Core

Public Class DragDropHelper

#Region "Propiedades"
    ''' <summary>
    ''' Empty marker type whose Type serves as the data format key for multi-item payloads.
    ''' </summary>
    Friend NotInheritable Class MultiDrag
    End Class

    ''' <summary>
    ''' Shared by all instances: it is set when a drag starts and cleared once the blocking drag
    ''' call returns.
    ''' </summary>
    Private Shared _DraggingObject As Object
    Public Shared ReadOnly Property DraggingObject As Object
        Get
            Return _DraggingObject
        End Get
    End Property
    Public Shared ReadOnly Property IsPerformingDragOperation As Boolean
        Get
            Return _DraggingObject IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Press position relative to the window root. (0,0) means no press is recorded, so a drag
    ''' cannot start until the button goes down again.
    ''' </summary>
    Private _startPoint As New System.Windows.Point(0, 0)

    Private ReadOnly Elemento As FrameworkElement
    Private ReadOnly Predicado As Func(Of Boolean)

    Private Ventana As Window
    Private ReadOnly GetAdornerElement As Func(Of UIElement)
    Private Adorner As PositionedAdornerContainer
    Private VentanaAllowDrop As Boolean
#End Region

#Region "Constructor"
    Public Sub New(ele As FrameworkElement, canDragDrop As Func(Of Boolean))

        Elemento = ele
        Predicado = canDragDrop
        AddHandler ele.PreviewMouseLeftButtonDown, AddressOf PreviewMouseLeftButtonDown

    End Sub
    ''' <summary>
    ''' Adorner support needs the host window, and the element can only reach it through the visual
    ''' tree after it has loaded, hence the Loaded hook.
    ''' </summary>
    Public Sub New(ele As FrameworkElement,
                   canDragDrop As Func(Of Boolean),
                   adorner As Func(Of UIElement)
                  )
        Me.New(ele, canDragDrop)
        GetAdornerElement = adorner
        AddHandler ele.Loaded, AddressOf ConseguirVentana
    End Sub
#End Region

#Region "Métodos públicos"
    Private Shared Function IsWithinScrollBar(e As System.Windows.Input.MouseEventArgs) As Boolean
        If TypeOf e.OriginalSource Is FrameworkElement Then
            Return DirectCast(e.OriginalSource, FrameworkElement).VisualTreeAncestor(Of System.Windows.Controls.Primitives.ScrollBar)() IsNot Nothing
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns True only while the left button is held and a press was recorded. The pointer must
    ''' also be off any scroll bar, the predicate must allow the drag, and the pointer must have
    ''' moved past the system drag threshold on either axis. Example: with a press at (100,50) and a
    ''' horizontal threshold of 4, a move to (105,50) gives 5 &gt; 4, so a drag may start. A press
    ''' with either coordinate exactly zero counts as no press.
    ''' </summary>
    Public Function CanDoDragDrop(e As System.Windows.Input.MouseEventArgs) As Boolean
        If e.LeftButton = System.Windows.Input.MouseButtonState.Pressed Then
            If _startPoint.X.CompareTo(0) <> 0 AndAlso
               _startPoint.Y.CompareTo(0) <> 0 AndAlso
               Not IsWithinScrollBar(e) AndAlso
               Predicado.Invoke Then

                Dim mousePos As System.Windows.Point = e.GetPosition(Nothing)
                Return Math.Abs(mousePos.X - _startPoint.X) > SystemParameters.MinimumHorizontalDragDistance Or
                       Math.Abs(mousePos.Y - _startPoint.Y) > SystemParameters.MinimumVerticalDragDistance
            End If
        End If
        Return False
    End Function
    Public Sub DoDragDrop(type As Type,
                          o As Object
                         )
        DoDragDrop(New DataObject(type, o), o)
    End Sub
    Public Sub DoDragDrop(dataFormat As String,
                          o As Object
                         )
        DoDragDrop(New DataObject(dataFormat, o), o)
    End Sub
    Public Sub DoDragDrop(dataFormat As String,
                          formatObject As Object,
                          type As Type,
                          o As Object
                         )
        Dim data As DataObject = New DataObject
        data.SetData(dataFormat, formatObject)
        data.SetData(type, o)
        DoDragDrop(data, o)
    End Sub
    ''' <summary>
    ''' Only the marker format is set here, so drop targets read the collection through
    ''' GetType(MultiDrag) and the dragged object through DraggingObject.
    ''' </summary>
    Public Sub DoMultiDragDrop(draggingObject As Object,
                               multiValues As IEnumerable
                              )
        Dim data As DataObject = New DataObject
        data.SetData(GetType(MultiDrag), multiValues)
        DoDragDrop(data, draggingObject)
    End Sub
    Public Sub DoMultiDragDrop(dataFormat As String,
                               formatObject As Object,
                               type As Type,
                               o As Object,
                               multiValues As IEnumerable
                              )
        Dim data As DataObject = New DataObject
        data.SetData(dataFormat, formatObject)
        data.SetData(type, o)
        data.SetData(GetType(MultiDrag), multiValues)

        DoDragDrop(data, o)
    End Sub
#End Region

#Region "Métodos privados"
    ''' <summary>
    ''' Resetting the start point first stops later mouse moves from starting a second drag after
    ''' this one. System.Windows.DragDrop.DoDragDrop blocks until the drop finishes or is cancelled,
    ''' so the adorner and the shared dragging object last for exactly that span.
    ''' </summary>
    Public Sub DoDragDrop(data As DataObject,
                           o As Object
                          )
        _startPoint = New System.Windows.Point(0, 0)
        _DraggingObject = o

        AddAdorner()

        ' Exceptions are logged, or passed to Box when EntryAssembly.IsDevelopment holds, and are
        ' not rethrown, so the cleanup below always runs.
        Try
            System.Windows.DragDrop.DoDragDrop(Elemento, data, DragDropEffects.Copy Or DragDropEffects.Move Or DragDropEffects.Scroll)
        Catch ex As Exception

            If Not EntryAssembly.IsDevelopment Then
                ex.LogException()
            Else
                Box(ex)
            End If
        End Try

        RemoveAdorner()
        _DraggingObject = Nothing
    End Sub
#End Region

#Region "Eventos"
    Private Sub PreviewMouseLeftButtonDown(sender As Object,
                                           e As System.Windows.Input.MouseEventArgs
                                          )
        _startPoint = e.GetPosition(Nothing)
    End Sub
#End Region

#Region "Adorners"
    Private Sub ConseguirVentana(sender As Object,
                                 e As RoutedEventArgs
                                )
        Ventana = Elemento.VisualTreeAncestor(Of Window)()
    End Sub
    Private Sub DragOverHandler(sender As Object,
                                e As System.Windows.DragEventArgs
                               )
        ' Measured relative to the window content, the element whose adorner layer holds the
        ' adorner, so the coordinates line up.
        Dim current As System.Windows.Point = e.GetPosition(Ventana.Content)
        Adorner.UpdateLocation(current)
    End Sub
    ''' <summary>
    ''' Runs only for helpers built with an adorner factory and relies on the Loaded handler having
    ''' set Ventana. The window accepts drops for the duration so that its PreviewDragOver fires
    ''' everywhere and the adorner can follow the pointer. Its earlier AllowDrop value is kept for
    ''' RemoveAdorner.
    ''' </summary>
    Private Sub AddAdorner()
        If GetAdornerElement IsNot Nothing Then
            Adorner = New PositionedAdornerContainer(Ventana.Content, GetAdornerElement.Invoke)
            Adorner.Opacity = 0.5
            ' Keeps the adorner from becoming the element under the pointer, which would hide the
            ' real drop targets.
            Adorner.IsHitTestVisible = False
            Documents.AdornerLayer.GetAdornerLayer(Ventana.Content).Add(Adorner)

            VentanaAllowDrop = Ventana.AllowDrop
            Ventana.AllowDrop = True
            AddHandler Ventana.PreviewDragOver, AddressOf DragOverHandler
        End If
    End Sub
    Private Sub RemoveAdorner()
        If Adorner IsNot Nothing Then
            Documents.AdornerLayer.GetAdornerLayer(Ventana.Content).Remove(Adorner)
            Ventana.AllowDrop = VentanaAllowDrop
            RemoveHandler Ventana.PreviewDragOver, AddressOf DragOverHandler
        End If
    End Sub
#End Region

End Class

' Attaches a resize grip to an element through an adorner. Setting IsResizeElement builds a
' ResizeAdorner, either immediately or once the element is loaded (for a Popup, once it opens).
' Dragging the grip with the left button then adds the mouse movement to the element's Width and
' Height. On every drag step the adorner reads IsWidthSizable and IsHeightSizable to gate each
' axis, and PointReferenceElement to fix the coordinate space of mouse positions. ResizeVisual
' supplies a custom grip and is read only when the adorner is created.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Input
Namespace Behaviors
Public NotInheritable Class ResizeBehavior


#Region "Unable To Resize"
#Region "IsResizeElement Property"
    ''' <summary>
    ''' The change callback is what installs the grip; because the default is False, setting True in
    ''' markup triggers it.
    ''' </summary>
    Public Shared ReadOnly IsResizeElementProperty As DependencyProperty =
     DependencyProperty.RegisterAttached("IsResizeElement", GetType(Boolean), GetType(ResizeBehavior),
     New PropertyMetadata(False, AddressOf OnIsResizeElementPropertyChanged))

    Public Shared Function GetIsResizeElement(control As FrameworkElement) As Boolean
        Return CBool(control.GetValue(IsResizeElementProperty))
    End Function

    Public Shared Sub SetIsResizeElement(control As FrameworkElement, value As Boolean)
        control.SetValue(IsResizeElementProperty, value)
    End Sub
#End Region

#Region "IsWidthSizable & IsHeightSizable Properties"
    ''' <summary>
    ''' Both default to True and are read on every drag step, so toggling one during a drag takes
    ''' effect on the next mouse move.
    ''' </summary>
    Public Shared ReadOnly IsWidthSizableProperty As DependencyProperty =
     DependencyProperty.RegisterAttached("IsWidthSizable", GetType(Boolean), GetType(ResizeBehavior), New PropertyMetadata(True))

    Public Shared Function GetIsWidthSizable(control As FrameworkElement) As Boolean
        Return CBool(control.GetValue(IsWidthSizableProperty))
    End Function

    Public Shared Sub SetIsWidthSizable(control As FrameworkElement, value As Boolean)
        control.SetValue(IsWidthSizableProperty, value)
    End Sub

    Public Shared ReadOnly IsHeightSizableProperty As DependencyProperty =
     DependencyProperty.RegisterAttached("IsHeightSizable", GetType(Boolean), GetType(ResizeBehavior), New PropertyMetadata(True))

    Public Shared Function GetIsHeightSizable(control As FrameworkElement) As Boolean
        Return CBool(control.GetValue(IsHeightSizableProperty))
    End Function

    Public Shared Sub SetIsHeightSizable(control As FrameworkElement, value As Boolean)
        control.SetValue(IsHeightSizableProperty, value)
    End Sub
#End Region

#Region "ResizeVisual Property"
    ''' <summary>
    ''' Optional element used as the grip; if it is Nothing when the adorner is created, a 16x16
    ''' image aligned bottom-right is used instead, and later changes do not replace an existing
    ''' grip.
    ''' </summary>
    Public Shared ReadOnly ResizeVisualProperty As DependencyProperty =
     DependencyProperty.RegisterAttached("ResizeVisual", GetType(FrameworkElement), GetType(ResizeBehavior))

    Public Shared Function GetResizeVisual(control As FrameworkElement) As FrameworkElement
        Return CType(control.GetValue(ResizeVisualProperty), FrameworkElement)
    End Function

    Public Shared Sub SetResizeVisual(control As FrameworkElement, value As FrameworkElement)
        control.SetValue(ResizeVisualProperty, value)
    End Sub
#End Region

#Region "PointReferenceElement Property"
    ''' <summary>
    ''' Element whose coordinates mouse positions are taken in during a drag; it is filled with the
    ''' element itself when IsResizeElement changes and no reference has been set.
    ''' </summary>
    Public Shared ReadOnly PointReferenceElementProperty As DependencyProperty =
     DependencyProperty.RegisterAttached("PointReferenceElement", GetType(FrameworkElement), GetType(ResizeBehavior))

    Public Shared Function GetPointReferenceElement(control As FrameworkElement) As FrameworkElement
        Return CType(control.GetValue(PointReferenceElementProperty), FrameworkElement)
    End Function

    Public Shared Sub SetPointReferenceElement(control As FrameworkElement, value As FrameworkElement)
        control.SetValue(PointReferenceElementProperty, value)
    End Sub
#End Region

    ''' <summary>
    ''' Chooses when to build the adorner, since the adorner layer is looked up at that moment: at
    ''' once if the element is loaded, otherwise on a Popup's Opened or any other element's Loaded.
    ''' </summary>
    Private Shared Sub OnIsResizeElementPropertyChanged(obj As DependencyObject, args As DependencyPropertyChangedEventArgs)
        Dim elem As FrameworkElement = TryCast(obj, FrameworkElement)
        If elem IsNot Nothing AndAlso TypeOf args.NewValue Is Boolean Then
            If GetPointReferenceElement(elem) Is Nothing Then
                SetPointReferenceElement(elem, elem)
            End If
            If elem.IsLoaded Then
                ' The typed Nothing selects the RoutedEventArgs overload, which treats the
                ' element, Popup included, as a plain FrameworkElement.
                CreateAdorner(elem, CType(Nothing, RoutedEventArgs))
            Else
                If TypeOf (elem) Is Popup Then
                    ' AddressOf resolves to the overload matching each event's delegate: the
                    ' EventArgs one for Opened, the RoutedEventArgs one for Loaded.
                    AddHandler CType(elem, Popup).Opened, AddressOf CreateAdorner
                Else
                    AddHandler elem.Loaded, AddressOf CreateAdorner
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' For a Popup the adorner goes into the layer of the popup's Child and is drawn over that
    ''' child, while the Popup itself is the element being resized.
    ''' </summary>
    Private Shared Sub CreateAdorner(sender As Object, e As EventArgs) 'Cuando se usa Popup
        Dim Popup As Popup = CType(sender, Popup)
        AdornerLayer.GetAdornerLayer(CType(Popup.Child, Media.Visual)).Add(
            New ResizeAdorner(Popup, Popup.Child))
        RemoveHandler Popup.Opened, AddressOf CreateAdorner 'Opened es para que lo cree solo una ves
    End Sub

    Private Shared Sub CreateAdorner(sender As Object, e As RoutedEventArgs) 'cuando no se usa Popup, porque las demas propiedades del ventana no se pueden ver en tiempo de diseño en VS2015
        Dim element As FrameworkElement = CType(sender, FrameworkElement)

        Dim Layer = AdornerLayer.GetAdornerLayer(element)
        ' The handler is removed only when an adorner is actually added; an element that already
        ' had adorners stays subscribed and repeats this check on later Loaded events.
        If Layer.GetAdorners(element) Is Nothing Then ' Cuando se usa Unable To resize, para que que no cree dos Adorners
            Layer.Add(New ResizeAdorner(element))
            RemoveHandler element.Loaded, AddressOf CreateAdorner 'Loaded es para que lo cree solo una ves
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Adorner that hosts the grip as its single visual child and turns drags on it into size
    ''' changes of ResizingElement.
    ''' </summary>
    Private Class ResizeAdorner
        Inherits Adorner


#Region "Default Properties"

        ''' <summary>
        ''' WithEvents lets the Handles clauses below bind to whichever element is assigned here,
        ''' the custom ResizeVisual or the default image.
        ''' </summary>
        Private WithEvents ResizeGrip As FrameworkElement

        ''' <summary>
        ''' Owning collection that parents the grip into this adorner's visual tree; the overrides
        ''' at the end report it to WPF.
        ''' </summary>
        Private ReadOnly visualChildren As New VisualCollection(Me)

        Private _ResizingElement As FrameworkElement
        Private Property ResizingElement As FrameworkElement
            Get
                Return _ResizingElement
            End Get
            Set(value As FrameworkElement)
                _ResizingElement = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Pointer position, in PointReferenceElement coordinates, from which the next size delta
        ''' is measured; each axis advances only when its new size is accepted.
        ''' </summary>
        Private LastPoint As Point
        ''' <summary>
        ''' True from the first move with the left button down until a move without it; it decides
        ''' when the mouse is captured and released.
        ''' </summary>
        Private IsResizing As Boolean = False

        ''' <summary>
        ''' Draws over renderableElement while resizing adornedElement, as used for a Popup and its
        ''' Child.
        ''' </summary>
        Public Sub New(adornedElement As UIElement, renderableElement As UIElement)
            MyBase.New(renderableElement)
            Initialize(adornedElement)
        End Sub

        Public Sub New(adornedElement As UIElement)
            MyBase.New(adornedElement)
            Initialize(adornedElement)
        End Sub

        Private Sub Initialize(adornedElement As UIElement)
            ResizingElement = CType(adornedElement, FrameworkElement)
            ResizeGrip = GetResizeVisual(CType(adornedElement, FrameworkElement))

            If ResizeGrip Is Nothing Then
                ResizeGrip = New Image With {.Source = Recursos.BitmapImage("/Resources/img/16x16/resize_grip.png"),
                    .Width = 16, .Height = 16,
                    .Cursor = Input.Cursors.SizeNWSE,
                    .HorizontalAlignment = HorizontalAlignment.Right,
                    .VerticalAlignment = VerticalAlignment.Bottom}
            End If


            visualChildren.Add(ResizeGrip)
        End Sub

        ''' <summary>
        ''' The first move with the left button down only records the start point and captures the
        ''' mouse; each later move adds the pointer delta to the current size.
        ''' </summary>
        Private Sub OnVisualPreviewMouseMove(sender As Object, e As MouseEventArgs) Handles ResizeGrip.PreviewMouseMove
            If e.LeftButton = MouseButtonState.Pressed AndAlso ResizingElement IsNot Nothing Then
                e.Handled = True
                Dim currentPoint As Point = e.GetPosition(GetPointReferenceElement(ResizingElement))


                If Not IsResizing Then
                    IsResizing = True
                    LastPoint = currentPoint
                    ResizeGrip.CaptureMouse()
                Else

                    Dim elementWidth As Double = ResizingElement.ActualWidth
                    Dim elementHeight As Double = ResizingElement.ActualHeight

                    ' An explicit Width or Height wins over the actual size, so deltas build on
                    ' the value set; e.g. Width NaN, ActualWidth 200, LastPoint.X 50 and current X
                    ' 70 give w = 220.
                    If Not Double.IsNaN(ResizingElement.Width) Then elementWidth = ResizingElement.Width
                    If Not Double.IsNaN(ResizingElement.Height) Then elementHeight = ResizingElement.Height

                    Dim w As Double = elementWidth + (currentPoint.X - LastPoint.X)
                    Dim h As Double = elementHeight + (currentPoint.Y - LastPoint.Y)


                    ' A size below MinWidth is rejected without moving LastPoint, so the next size
                    ' is still measured from the last accepted point: with Width 110, MinWidth 100
                    ' and LastPoint.X 70, a move to X 50 (w 90) is ignored and a move to X 65
                    ' gives Width 105.
                    If GetIsWidthSizable(ResizingElement) AndAlso w >= ResizingElement.MinWidth Then
                        ResizingElement.Width = w
                        LastPoint.X = currentPoint.X
                    End If

                    If GetIsHeightSizable(ResizingElement) AndAlso h >= ResizingElement.MinHeight Then
                        ResizingElement.Height = h
                        LastPoint.Y = currentPoint.Y
                    End If

                End If
            Else
                ' IsResizing is cleared before capture is released, so the LostMouseCapture raised
                ' by the release does not recapture.
                If IsResizing Then
                    IsResizing = False
                    ResizeGrip.ReleaseMouseCapture()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Capture lost during a drag is taken back and the move logic rerun, which ends the drag
        ''' if the left button is no longer pressed.
        ''' </summary>
        Sub Prevent_lostMouseCapture(sender As Object, e As Input.MouseEventArgs) Handles ResizeGrip.LostMouseCapture
            If IsResizing Then
                ResizeGrip.CaptureMouse()
                OnVisualPreviewMouseMove(sender, e)
            End If
        End Sub


        ''' <summary>
        ''' The grip is arranged over the whole adorner rectangle, so its own alignment places it;
        ''' the default image lands in the bottom-right corner.
        ''' </summary>
        Protected Overrides Function ArrangeOverride(finalSize As Size) As Size
            ResizeGrip.Arrange(New Rect(finalSize))
            Return finalSize
        End Function

        ''' <summary>
        ''' Must agree with GetVisualChild: a single child, the grip.
        ''' </summary>
        Protected Overrides ReadOnly Property VisualChildrenCount As Integer
            Get
                Return 1
            End Get
        End Property


        Protected Overrides Function GetVisualChild(index As Integer) As Visual
            Return ResizeGrip 'este siempre debe estar en 0
        End Function


    End Class
End Class
End Namespace

' An abstract popup tied to a ParentElement. On opening it places itself below that element or
' under the mouse. It closes when the element loses keyboard focus or the element's window is
' deactivated. Changing ParentElement moves the focus handler and hooks the window's Deactivated
' event, deferring the window lookup until the element is loaded. Padding is applied to the child
' as its margin.
Imports System.Windows
Imports System.ComponentModel
Imports System.Windows.Input
Imports DevExpress.Xpf.Core
Imports System.Windows.Controls
Imports DevExpress.XtraPrinting.Native
Imports System.Windows.Controls.Primitives

Namespace Controls
    Public MustInherit Class PopupDesvinculado
        Inherits Popup

        ''' <summary>
        ''' A plain CLR property, not bindable; OnOpen reads it to choose between cursor placement
        ''' and element placement.
        ''' </summary>
        Public Property ShowUnderCursor As Boolean

        ''' <summary>
        ''' Space between the popup's edge and its content: a Popup draws no frame, so it is given
        ''' to the content as its margin, whenever either changes.
        ''' </summary>
        Public Shared ReadOnly PaddingProperty As DependencyProperty = System.Windows.Controls.Control.PaddingProperty.AddOwner(GetType(PopupDesvinculado), New FrameworkPropertyMetadata(New Thickness, Sub(d, e) CType(d, PopupDesvinculado).ApplyPadding()))

        Public Property Padding As Thickness
            Get
                Return GetValue(PaddingProperty)
            End Get
            Set(value As Thickness)
                SetValue(PaddingProperty, value)
            End Set
        End Property

        Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)
            ' Reapplies the padding when the child is replaced, so a new child also gets the
            ' current Padding.
            If e.Property Is ChildProperty Then ApplyPadding()
        End Sub

        Private Sub ApplyPadding()
            Dim content = TryCast(Child, FrameworkElement)
            If content IsNot Nothing Then content.Margin = Padding
        End Sub

        Public Shared ReadOnly ParentElementProperty As DependencyProperty = DependencyProperty.Register("ParentElement", GetType(FrameworkElement), GetType(PopupDesvinculado), New PropertyMetadata(Nothing, AddressOf ParentElement_Changed))

        Public Property ParentElement As FrameworkElement
            Get
                Return GetValue(ParentElementProperty)
            End Get
            Set(value As FrameworkElement)
                SetValue(ParentElementProperty, value)
            End Set
        End Property

        Private Overloads Shared Sub ParentElement_Changed(obj As Object, e As DependencyPropertyChangedEventArgs)
            Dim popupControl = CType(obj, PopupDesvinculado)

            If e.NewValue IsNot Nothing Then
                Dim newElement = CType(e.NewValue, FrameworkElement)

                ' A window ancestor can only be found once the element is loaded, so an unloaded
                ' element hooks its window on Loaded instead.
                If newElement.IsLoaded Then
                    popupControl.VinCularEventosDeVentana()
                Else
                    AddHandler newElement.Loaded, AddressOf popupControl.VinCularEventosDeVentana
                End If

                AddHandler newElement.LostFocus, AddressOf popupControl.CloseOnLostFocus
            End If

            ' The old element's focus and Loaded handlers are always detached; its window handler
            ' is detached only when the old element is still loaded, because its window is looked up through it.
            If e.OldValue IsNot Nothing Then
                RemoveHandler CType(e.OldValue, FrameworkElement).LostFocus, AddressOf popupControl.CloseOnLostFocus
                RemoveHandler CType(e.OldValue, FrameworkElement).Loaded, AddressOf popupControl.VinCularEventosDeVentana
                If CType(e.OldValue, FrameworkElement).IsLoaded Then
                    RemoveHandler CType(e.OldValue, FrameworkElement).VisualTreeAncestor(Of Window).Deactivated, AddressOf popupControl.CloseOnLostFocus
                End If
            End If
        End Sub

        Private Overloads Sub VinCularEventosDeVentana(sender As Object, e As RoutedEventArgs)
            VinCularEventosDeVentana()
            ' The Loaded handler detaches itself after one run, so reloading the element does not
            ' hook the window a second time.
            RemoveHandler ParentElement.Loaded, AddressOf VinCularEventosDeVentana
        End Sub

        Private Overloads Sub VinCularEventosDeVentana()
            Dim popupwindow = ParentElement.VisualTreeAncestor(Of Window)()
            ' An element with no Window ancestor leaves the popup closing only on lost focus.
            If popupwindow IsNot Nothing Then AddHandler popupwindow.Deactivated, AddressOf CloseOnLostFocus
        End Sub

        Private Overloads Sub CloseOnLostFocus(sender As Object, e As EventArgs)
            ' From LostFocus the sender is ParentElement, and the popup stays open while focus is
            ' still inside it or its descendants. From the window's Deactivated event the sender
            ' is the window, so the popup always closes.
            If sender IsNot ParentElement OrElse Not ParentElement.IsKeyboardFocusWithin Then
                IsOpen = False
            End If
        End Sub

        Sub New()
            ShowUnderCursor = False
            ' Gives the popup the application's current DevExpress theme name.
            ThemeManager.SetThemeName(Me, ThemeManager.ActualApplicationThemeName)
        End Sub

        ''' <summary>
        ''' ParentElement must be set when the popup opens. Without ShowUnderCursor the point is the
        ''' element's bottom-left corner on screen: an element whose top-left is at (100, 200) with
        ''' height 30 gives (100, 230). The placement rectangle then takes the element's rendered
        ''' size.
        ''' </summary>
        Protected Sub OnOpen() Handles Me.Opened
            Dim location As Point
            If ShowUnderCursor Then
                location = Input.Mouse.GetPosition(ParentElement)
                location = ParentElement.PointToScreen(location)
            Else
                location = ParentElement.PointToScreen(New Point())
                location.Y = location.Y + ParentElement.ActualHeight
            End If
            PlacementRectangle = New Rect(location, ParentElement.RenderSize)
        End Sub
    End Class
End Namespace

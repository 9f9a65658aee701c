' A DevExpress bar check item that carries its own MinWidth dependency property and applies it to
' the control that draws its link. The shared constructor registers the item type with the nested
' link type, and that link type with the nested link control, so the bar builds these classes for
' this item. When a link control loads it stores itself on the item and copies the current
' MinWidth. Later changes reach it through the property-changed callback, and values set before
' any load are simply applied at load time.
Imports System.Windows
Imports DevExpress.Xpf.Bars

Namespace View
Public Class BarCheckItemMinWidth
    Inherits BarCheckItem

    ''' <summary>
    ''' Filled in only by the link control's OnLoaded and overwritten on each load, so only the
    ''' control that loaded last follows later MinWidth changes.
    ''' </summary>
    Private LinkControl As BarCheckItemMinWidthLinkControl

    Public Shared ReadOnly MinWidthProperty As DependencyProperty = _
        DependencyProperty.Register(
        "MinWidth", _
        GetType(Double), _
        GetType(BarCheckItemMinWidth), _
        New PropertyMetadata(New PropertyChangedCallback(AddressOf OnMinWidthChanged)))

    Shared Sub New()
        BarItemLinkCreator.Default.RegisterObject(
            GetType(BarCheckItemMinWidth),
            GetType(BarCheckItemMinWidthLink),
            Function(x) New BarCheckItemMinWidthLink())

        BarItemLinkControlCreator.Default.RegisterObject(
            GetType(BarCheckItemMinWidthLink),
            GetType(BarCheckItemMinWidthLinkControl),
            Function(x) New BarCheckItemMinWidthLinkControl())
    End Sub

    Public Property MinWidth As Double
        Get
            Return GetValue(MinWidthProperty)
        End Get
        Set(value As Double)
            SetValue(MinWidthProperty, value)
        End Set
    End Property

    Private Shared Sub OnMinWidthChanged(
            bcimw As BarCheckItemMinWidth,
            e As DependencyPropertyChangedEventArgs)
        ' Before any link control has loaded this is Nothing; the new value then waits in the
        ' property until OnLoaded copies it.
        If bcimw.LinkControl IsNot Nothing Then
            bcimw.LinkControl.MinWidth = bcimw.MinWidth
        End If
    End Sub

    Private Class BarCheckItemMinWidthLink
        Inherits BarCheckItemLink
        Public Sub New()
            MyBase.new()

        End Sub
    End Class

    Private Class BarCheckItemMinWidthLinkControl
        Inherits BarCheckItemLinkControl

        Private ReadOnly Property BarCheckItemMinWidth As BarCheckItemMinWidth
            Get
                Return TryCast(Me.ButtonItem, BarCheckItemMinWidth)
            End Get
        End Property

        Protected Overrides Sub OnLoaded(
                sender As Object,
                e As RoutedEventArgs)
            MyBase.OnLoaded(sender, e)
            ' Registering here before copying means any later change goes straight to this control
            ' through OnMinWidthChanged.
            Me.BarCheckItemMinWidth.LinkControl = Me
            Me.MinWidth = Me.BarCheckItemMinWidth.MinWidth
        End Sub
    End Class
End Class
End Namespace

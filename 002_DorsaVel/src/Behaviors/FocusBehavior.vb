' Moves keyboard focus once an element has loaded. Assigning a Boolean to FocusInicial subscribes
' the Loaded handler. On load, the work is deferred through the dispatcher: True focuses the
' element itself, and False moves focus upward from it.
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading

Namespace Behaviors
Public NotInheritable Class FocusBehavior

	''' <summary>
	''' The type is nullable with a Nothing default, so the change callback can tell an explicit
	''' assignment from the unset state.
	''' </summary>
	Public Shared ReadOnly FocusInicialProperty As DependencyProperty =
		DependencyProperty.RegisterAttached("FocusInicial",
											GetType(Boolean?),
											GetType(FocusBehavior),
											New PropertyMetadata(Nothing, AddressOf OnFocusFirstPropertyChanged))

	Public Shared Function GetFocusInicial(control As FrameworkElement) As Boolean
		' CBool of a Nothing value yields False, so an unset property reads as False.
		Return CBool(control.GetValue(FocusInicialProperty))
	End Function
	Public Shared Sub SetFocusInicial(control As FrameworkElement, value As Boolean)
		control.SetValue(FocusInicialProperty, value)
	End Sub
	Private Shared Sub OnFocusFirstPropertyChanged(ByVal obj As DependencyObject, ByVal args As DependencyPropertyChangedEventArgs)
		Dim control = TryCast(obj, FrameworkElement)
		' Nothing fails the TypeOf test, so clearing the value does not subscribe a handler.
		If control IsNot Nothing AndAlso TypeOf (args.NewValue) Is Boolean Then
			AddHandler control.Loaded, AddressOf OnControlLoaded
		End If
	End Sub

    Private Shared Sub OnControlLoaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim control = DirectCast(sender, FrameworkElement)
        ' Deferring to Render priority lets the Loaded event finish before focus is requested.
        control.Dispatcher.BeginInvoke(Sub()
                                           If GetFocusInicial(control) Then
                                               control.Focus()
                                           Else
                                               control.MoveFocus(New TraversalRequest(FocusNavigationDirection.Up))
                                           End If
                                       End Sub,
                                       DispatcherPriority.Render)
    End Sub

End Class
End Namespace

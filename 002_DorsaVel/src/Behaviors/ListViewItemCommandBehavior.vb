' Runs ICommands on double-click in two ways. A list-level command on a ListBox uses a handler
' that finds the clicked ListBoxItem and picks a parameter. An item-level command set on a
' ListBoxItem is run with that item's own parameter. The list-level handler delegate is kept in a
' private attached property so the same instance can be removed later.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace Behaviors
Public NotInheritable Class ListViewItemCommandBehavior

	Public Shared ReadOnly ListViewItemDoubleClickCommandProperty As DependencyProperty =
		DependencyProperty.RegisterAttached("ListViewItemDoubleClickCommand",
											GetType(ICommand),
											GetType(ListViewItemCommandBehavior),
											New PropertyMetadata(Nothing, AddressOf ListViewItemDoubleClickCommandPropertyChanged))

	''' <summary>
	''' Defaults to True, so the clicked item's DataContext becomes the parameter when the item sets
	''' no explicit DoubleClickCommandParameter.
	''' </summary>
	Public Shared ReadOnly ListViewItemDoubleClickUseDataContextAsCommandParameterProperty As DependencyProperty =
		DependencyProperty.RegisterAttached("ListViewItemDoubleClickUseDataContextAsCommandParameter",
											GetType(Boolean),
											GetType(ListViewItemCommandBehavior),
											New FrameworkPropertyMetadata(True))

	Public Shared ReadOnly DoubleClickCommandProperty As DependencyProperty =
		DependencyProperty.RegisterAttached("DoubleClickCommand",
											GetType(ICommand),
											GetType(ListViewItemCommandBehavior),
											New PropertyMetadata(Nothing, AddressOf DoubleClickCommandPropertyChanged))

	Public Shared ReadOnly DoubleClickCommandParameterProperty As DependencyProperty =
		DependencyProperty.RegisterAttached("DoubleClickCommandParameter",
											GetType(Object),
											GetType(ListViewItemCommandBehavior),
											New PropertyMetadata(Nothing))

	''' <summary>
	''' Each ListViewHandler creates a new delegate, and RemoveHandler needs that exact instance, so
	''' it is stored per ListBox here.
	''' </summary>
	Private Shared ReadOnly MouseDoubleClickHandlerProperty As DependencyProperty =
		DependencyProperty.RegisterAttached("MouseDoubleClickHandler",
											GetType([Delegate]),
											GetType(ListViewItemCommandBehavior),
											New PropertyMetadata(Nothing))

	Private Shared Sub ListViewItemDoubleClickCommandPropertyChanged(ByVal lv As ListBox, ByVal e As DependencyPropertyChangedEventArgs)

		If lv Is Nothing Then Exit Sub

		Dim h As New ListViewHandler(lv)

		' The handler is attached only on a Nothing to non-Nothing transition. Replacing one
		' command with another keeps the handler, which reads the current command at click time.
		If e.NewValue IsNot Nothing AndAlso e.OldValue Is Nothing Then
			'adding handler
			Dim d = h.GetNewMouseDoubleClickHandler
			lv.SetValue(MouseDoubleClickHandlerProperty, d)
			' The handler is registered with handledEventsToo set to True, so it is still invoked
			' when the event was already marked handled.
			lv.AddHandler(Control.MouseDoubleClickEvent, d, True)
		ElseIf e.NewValue Is Nothing AndAlso e.OldValue IsNot Nothing Then
			'removing handler
			lv.RemoveHandler(Control.MouseDoubleClickEvent, CType(lv.GetValue(MouseDoubleClickHandlerProperty), [Delegate]))
			lv.ClearValue(MouseDoubleClickHandlerProperty)
		End If

	End Sub

	Private Shared Sub OnListViewItemMouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
		' For item-level commands, both the command and the parameter are read from the sender
		' item itself.
		ExecuteCommand(GetDoubleClickCommand(DirectCast(sender, ListBoxItem)), GetDoubleClickCommandParameter(DirectCast(sender, ListBoxItem)), e)
	End Sub

	''' <summary>
	''' Handled is set only when a command exists, so a missing command leaves the event for other
	''' handlers.
	''' </summary>
	Private Shared Sub ExecuteCommand(ByVal command As ICommand, ByVal commandParameter As Object, ByVal e As MouseButtonEventArgs)

		If command IsNot Nothing Then
			command.Execute(commandParameter)
			e.Handled = True
		End If

	End Sub

	Public Shared Function GetListViewItemDoubleClickUseDataContextAsCommandParameter(ByVal lv As ListBox) As Boolean
		Return CBool(lv.GetValue(ListViewItemDoubleClickUseDataContextAsCommandParameterProperty))
	End Function

	Public Shared Sub SetListViewItemDoubleClickUseDataContextAsCommandParameter(ByVal lv As ListBox, ByVal value As Boolean)
		lv.SetValue(ListViewItemDoubleClickUseDataContextAsCommandParameterProperty, value)
	End Sub

	Public Shared Function GetListViewItemDoubleClickCommand(ByVal lv As ListBox) As ICommand
		Return CType(lv.GetValue(ListViewItemDoubleClickCommandProperty), ICommand)
	End Function

	Public Shared Sub SetListViewItemDoubleClickCommand(ByVal lv As ListBox, ByVal value As ICommand)
		lv.SetValue(ListViewItemDoubleClickCommandProperty, value)
	End Sub

	Public Shared Function GetDoubleClickCommand(ByVal lvi As ListBoxItem) As ICommand
		Return CType(lvi.GetValue(DoubleClickCommandProperty), ICommand)
	End Function

	Public Shared Sub SetDoubleClickCommand(ByVal lvi As ListBoxItem, ByVal value As ICommand)
		lvi.SetValue(DoubleClickCommandProperty, value)
	End Sub

	Public Shared Function GetDoubleClickCommandParameter(ByVal lvi As ListBoxItem) As Object
		Return lvi.GetValue(DoubleClickCommandParameterProperty)
	End Function

	Public Shared Sub SetDoubleClickCommandParameter(ByVal lvi As ListBoxItem, ByVal value As Object)
		lvi.SetValue(DoubleClickCommandParameterProperty, value)
	End Sub

	Private Shared Sub DoubleClickCommandPropertyChanged(ByVal lvi As ListBoxItem, ByVal e As DependencyPropertyChangedEventArgs)

		If lvi Is Nothing Then Exit Sub

		' The same transition rule as the list-level callback applies, and the shared method makes
		' RemoveHandler match the added delegate.
		If e.NewValue IsNot Nothing AndAlso e.OldValue Is Nothing Then
			'adding handler
			AddHandler lvi.MouseDoubleClick, AddressOf OnListViewItemMouseDoubleClick
		ElseIf e.NewValue Is Nothing AndAlso e.OldValue IsNot Nothing Then
			'removing handler
			RemoveHandler lvi.MouseDoubleClick, AddressOf OnListViewItemMouseDoubleClick
		End If

	End Sub

	''' <summary>
	''' Captures the ListBox so the click handler can read that list's attached command and
	''' parameter settings.
	''' </summary>
	Private Class ListViewHandler

		Private ReadOnly ListView As ListBox

		Public Sub New(ByVal lv As ListBox)
			ListView = lv
		End Sub

		Public Function GetNewMouseDoubleClickHandler() As [Delegate]
			Return New MouseButtonEventHandler(AddressOf OnListViewItemMouseDoubleClick)
		End Function

		Private Sub OnListViewItemMouseDoubleClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs)

			' OriginalSource is the innermost element clicked, so the code walks up to its
			' ListBoxItem. A click outside any item leaves lvi and the parameter as Nothing.
			Dim lvi As ListBoxItem = TryCast(e.OriginalSource, DependencyObject)?.VisualTreeAncestor(Of ListBoxItem)
			Dim commandParameter As Object = lvi

			If lvi IsNot Nothing Then
				Dim ret = ListViewItemCommandBehavior.GetDoubleClickCommandParameter(lvi)
				If ret Is Nothing Then
					' Parameter precedence: the item's explicit parameter wins. Otherwise, if the
					' list flag is True (the default), DataContext is used. Otherwise the
					' ListBoxItem itself is passed.
					commandParameter = If(ListViewItemCommandBehavior.GetListViewItemDoubleClickUseDataContextAsCommandParameter(ListView), lvi.DataContext, commandParameter)
				Else
					commandParameter = ret
				End If
			End If
			' The list's command is read at click time, so it reflects the latest binding value.
			ListViewItemCommandBehavior.ExecuteCommand(ListViewItemCommandBehavior.GetListViewItemDoubleClickCommand(ListView), commandParameter, e)

		End Sub

	End Class

End Class
End Namespace

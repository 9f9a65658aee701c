Imports System.Windows.Input

Namespace View
Partial Public Class MainWindow

    ''' <summary>
    ''' The list's double-click, mouse-up (which opens a double-clicked row) and context menu go to
    ''' the view model's commands, with the event's arguments.
    ''' </summary>
    Private Sub OnGridMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        Me.MainViewModel.OnTableViewMouseLeftButtonUpCommand.Execute(e)
    End Sub

    Private Sub OnGridRowDoubleClick(sender As Object, e As DevExpress.Xpf.Grid.RowDoubleClickEventArgs)
        Me.MainViewModel.OnTableViewRowDoubleClickCommand.Execute(e)
    End Sub

    Private Sub OnGridShowGridMenu(sender As Object, e As DevExpress.Xpf.Grid.GridMenuEventArgs)
        Me.MainViewModel.OnTableViewShowGridMenuCommand.Execute(e)
    End Sub

End Class
End Namespace

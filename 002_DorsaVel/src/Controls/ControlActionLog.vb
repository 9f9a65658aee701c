Imports ValmeZo

Namespace Controls
''' <summary>
''' The messages pane of a result view: each written message becomes one line, styled after its
''' MessageStyleEnum (errors red, successes green, important ones bold).
''' </summary>
Public Class ControlActionLog
    Inherits UserControl

    Private ReadOnly Lines As New StackPanel
    Private ReadOnly Scroll As New ScrollViewer With {.VerticalScrollBarVisibility = ScrollBarVisibility.Auto, .HorizontalScrollBarVisibility = ScrollBarVisibility.Auto}

    Public Sub New()
        Scroll.Content = Lines
        Content = Scroll
    End Sub

    ''' <summary>
    ''' Appends a line and scrolls to it. Safe to call from any thread.
    ''' </summary>
    Public Sub WriteLog(message As String, style As MessageStyleEnum)
        If Not Dispatcher.CheckAccess Then
            Dispatcher.Invoke(Sub() WriteLog(message, style))
            Return
        End If
        Dim line As New TextBlock With {.Text = message, .TextWrapping = TextWrapping.NoWrap, .Margin = New Thickness(2, 1, 2, 1)}
        Select Case style
            Case MessageStyleEnum.Error
                line.Foreground = System.Windows.Media.Brushes.Red
            Case MessageStyleEnum.Success
                line.Foreground = System.Windows.Media.Brushes.Green
            Case MessageStyleEnum.Important
                line.FontWeight = FontWeights.Bold
        End Select
        Lines.Children.Add(line)
        Scroll.ScrollToEnd()
    End Sub

    Public Sub ClearLogs()
        If Not Dispatcher.CheckAccess Then
            Dispatcher.Invoke(AddressOf ClearLogs)
            Return
        End If
        Lines.Children.Clear()
    End Sub

End Class
End Namespace

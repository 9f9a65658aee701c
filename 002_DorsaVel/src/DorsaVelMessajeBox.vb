Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo
Imports ValmeZo.Language

''' <summary>
''' The IMessageBox of the WPF programs (UserInteraction finds it through the service locator): a
''' dialog showing the message in a ControlMessageBox with the buttons its type asks for, on the
''' application's UI thread whichever thread asks.
''' </summary>
Public Class DorsaVelMessajeBox
    Implements IMessageBox

    Public Sub New()
    End Sub

    Public Sub Message(msg As Message) Implements IMessageBox.Message
        ' The result is discarded. Question-typed messages still get Yes/No buttons here, because
        ' the message's type alone decides the buttons.
        Show(msg, Nothing, False)
    End Sub

    Public Function Question(msg As Message) As QuestionResult Implements IMessageBox.Question
        ' Cancel, and closing a cancelable question, map to Cancel. Closing a non-cancelable
        ' question yields No and maps to No.
        Select Case Show(msg, Nothing, True)
            Case MessageBoxResult.Yes, MessageBoxResult.OK
                Return QuestionResult.Yes
            Case MessageBoxResult.No
                Return QuestionResult.No
            Case Else
                Return QuestionResult.Cancel
        End Select
    End Function

    ''' <summary>
    ''' Asks msg with extra command buttons beside Yes and No.
    ''' </summary>
    Public Shared Function AskQuestion(msg As Message, commands As IEnumerable(Of DorsaVelMessageBoxComandInfo)) As MessageBoxResult
        ' Because asked is True, the buttons are Yes/No/Cancel whatever the MessageType. The raw
        ' MessageBoxResult is returned, and the extra commands never set it.
        Return Show(msg, commands, True)
    End Function

    ''' <summary>
    ''' Questions (asked ones, whatever their MessageType: BoxCancelable asks with Info) offer Yes,
    ''' No (unless a cancelable question hides it) and Cancel when cancelable; other messages offer
    ''' OK. Closing the window counts as Cancel (as No without Cancel).
    ''' </summary>
    Private Shared Function Show(msg As Message, commands As IEnumerable(Of DorsaVelMessageBoxComandInfo), asked As Boolean) As MessageBoxResult
        ' When called off the UI thread, the same call is run synchronously through the
        ' application's dispatcher, where CheckAccess is True, so the dialog is always built on
        ' the UI thread. Without an Application, it runs on the calling thread.
        Dim dispatcher = Application.Current?.Dispatcher
        If dispatcher IsNot Nothing AndAlso Not dispatcher.CheckAccess Then
            Return dispatcher.Invoke(Function() Show(msg, commands, asked))
        End If

        ' closedResult is what the dialog returns when it closes without one of the standard
        ' buttons: the title-bar close, or a command button that closes it. For example, a
        ' non-cancelable question closed this way gives No.
        Dim isQuestion = asked OrElse msg.MessageType = MessageType.Question OrElse msg.MessageType = MessageType.WarningQuestion
        Dim closedResult = If(Not isQuestion, MessageBoxResult.OK, If(msg.Cancelable, MessageBoxResult.Cancel, MessageBoxResult.No))
        Dim result = closedResult

        Dim window As New Window With {
            .Title = EntryAssembly.AssemblyProduct,
            .SizeToContent = SizeToContent.WidthAndHeight,
            .ResizeMode = ResizeMode.NoResize,
            .ShowInTaskbar = False,
            .WindowStartupLocation = WindowStartupLocation.CenterScreen
        }
        ' The dialog is centred over the active window when there is one, and on the screen
        ' otherwise.
        Dim owner = SydadexApplication.Current?.GetActiveWindow()
        If owner IsNot Nothing AndAlso owner IsNot window Then
            window.Owner = owner
            window.WindowStartupLocation = WindowStartupLocation.CenterOwner
        End If

        Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right, .Margin = New Thickness(12, 0, 12, 12)}
        ' Each standard button stores its value in the captured result and then closes the window.
        ' This ends ShowDialog, and Show returns that value.
        Dim addButton =
            Sub(caption As String, value As MessageBoxResult, isDefault As Boolean, isCancel As Boolean)
                Dim b As New Button With {.Content = caption, .MinWidth = 80, .Margin = New Thickness(6, 0, 0, 0), .Padding = New Thickness(10, 3, 10, 3), .IsDefault = isDefault, .IsCancel = isCancel}
                AddHandler b.Click, Sub()
                                        result = value
                                        window.Close()
                                    End Sub
                buttons.Children.Add(b)
            End Sub

        ' Null entries and entries without a Command are skipped. Command buttons are added first,
        ' so they sit to the left of the standard buttons.
        For Each info In commands.EmptyIfNull.Where(Function(c) c?.Command IsNot Nothing)
            ' Each click handler captures its own copy of the entry.
            Dim commandInfo = info
            Dim b As New Button With {.Content = commandInfo.Command.Name, .MinWidth = 80, .Margin = New Thickness(6, 0, 0, 0), .Padding = New Thickness(10, 3, 10, 3)}
            If commandInfo.Command.Icono IsNot Nothing Then
                Dim content As New StackPanel With {.Orientation = Orientation.Horizontal}
                content.Children.Add(New Image With {.Source = commandInfo.Command.Icono, .Width = 16, .Height = 16, .Margin = New Thickness(0, 0, 6, 0)})
                content.Children.Add(New TextBlock With {.Text = commandInfo.Command.Name})
                b.Content = content
            End If
            ' Running a command leaves result unchanged. If CloseMessageBoxOnExecute is False, the
            ' dialog stays open and waits for a standard button.
            AddHandler b.Click, Sub()
                                    commandInfo.Command.Execute(Nothing)
                                    If commandInfo.CloseMessageBoxOnExecute Then window.Close()
                                End Sub
            buttons.Children.Add(b)
        Next

        If isQuestion Then
            addButton(Literals.Yes, MessageBoxResult.Yes, True, False)
            ' No is shown unless a cancelable question hides it with MostrarNo False. Without
            ' Cancel, No also answers Escape. For example, Cancelable True with MostrarNo False
            ' gives Yes and Cancel; Cancelable False gives Yes and No.
            If Not msg.Cancelable OrElse msg.MostrarNo Then addButton(Literals.No, MessageBoxResult.No, False, Not msg.Cancelable)
            If msg.Cancelable Then addButton(Literals.Cancel, MessageBoxResult.Cancel, False, True)
        Else
            ' Accept is both the default and the cancel button, so Enter and Escape both give OK.
            addButton(Literals.Accept, MessageBoxResult.OK, True, True)
        End If

        Dim panel As New DockPanel
        DockPanel.SetDock(buttons, Dock.Bottom)
        ' The button row is docked first so that the message, as the DockPanel's last child, fills
        ' the remaining space.
        panel.Children.Add(buttons)
        panel.Children.Add(New Controls.ControlMessageBox With {.Text = msg.FullMessage, .MessageType = msg.MessageType})
        window.Content = panel

        window.ShowDialog()
        Return result
    End Function

End Class

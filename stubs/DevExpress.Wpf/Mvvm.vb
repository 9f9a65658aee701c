' Stand-in for DevExpress.Mvvm, DevExpress.Mvvm.UI and DevExpress.Mvvm.Xpf (DevExpress MVVM Framework): delegate commands, a boolean negation converter, row click arguments and a notification service.
Imports System.Globalization

Namespace DevExpress.Mvvm
  ''' <summary>A command over two delegates.</summary>
  Public Class DelegateCommand(Of T)
    Implements ICommand
    Private ReadOnly ExecuteMethod As Action(Of T)
    Private ReadOnly CanExecuteMethod As Func(Of T, Boolean)
    Public Sub New(executeMethod As Action(Of T))
      Me.New(executeMethod, Nothing)
    End Sub
    Public Sub New(executeMethod As Action(Of T), canExecuteMethod As Func(Of T, Boolean))
      Me.ExecuteMethod = executeMethod
      Me.CanExecuteMethod = canExecuteMethod
    End Sub
    ''' <summary>
    ''' CanExecuteChanged here always rides CommandManager.RequerySuggested, so
    ''' RaiseCanExecuteChanged makes WPF requery every command, not just this one. DevExpress can
    ''' also raise the event on this command alone when its useCommandManager option is off, and
    ''' this stub has no such option.
    ''' </summary>
    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
      AddHandler(value As EventHandler)
        AddHandler CommandManager.RequerySuggested, value
      End AddHandler
      RemoveHandler(value As EventHandler)
        RemoveHandler CommandManager.RequerySuggested, value
      End RemoveHandler
      RaiseEvent(sender As Object, e As EventArgs)
        CommandManager.InvalidateRequerySuggested()
      End RaiseEvent
    End Event
    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
      Return CanExecuteMethod Is Nothing OrElse CanExecuteMethod(CType(parameter, T))
    End Function
    Public Sub Execute(parameter As Object) Implements ICommand.Execute
      ExecuteMethod?.Invoke(CType(parameter, T))
    End Sub
    Public Sub RaiseCanExecuteChanged()
      CommandManager.InvalidateRequerySuggested()
    End Sub
  End Class

  Public Class DelegateCommand
    Inherits DelegateCommand(Of Object)
    Public Sub New(executeMethod As Action)
      MyBase.New(Sub(o) executeMethod())
    End Sub
    Public Sub New(executeMethod As Action, canExecuteMethod As Func(Of Boolean))
      MyBase.New(Sub(o) executeMethod(), If(canExecuteMethod Is Nothing, Nothing, Function(o) canExecuteMethod()))
    End Sub
  End Class

  Public Enum NotificationResult
    Activated
    UserCanceled
    TimedOut
    ApplicationHidden
    Dropped
  End Enum
  Public Enum NotificationTemplate
    ShortHeaderAndLongText
  End Enum

  Public Interface INotification
    Function ShowAsync() As Task(Of NotificationResult)
    Sub Hide()
  End Interface
End Namespace

Namespace DevExpress.Mvvm.Xpf
  ''' <summary>Argument of a grid row click command: the row's item.</summary>
  Public Class RowClickArgs
    Public Sub New(item As Object)
      Me.Item = item
    End Sub
    Public ReadOnly Property Item As Object
    Public Property Handled As Boolean
  End Class
End Namespace

Namespace DevExpress.Mvvm.UI
  ''' <summary>True becomes False and back.</summary>
  Public Class BooleanNegationConverter
    Inherits Markup.MarkupExtension
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
      If TypeOf value Is Boolean Then Return Not CBool(value)
      Return value
    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      Return Convert(value, targetType, parameter, culture)
    End Function
    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
      Return Me
    End Function
  End Class

  ''' <summary>Shows notifications as small windows in the corner of the work area.</summary>
  Public Class NotificationService
    Public Property UseWin8NotificationsIfAvailable As Boolean
    Public Property ApplicationId As String
    Public Property PredefinedNotificationTemplate As DevExpress.Mvvm.NotificationTemplate
    Public Property PredefinedNotificationDuration As TimeSpan = TimeSpan.FromSeconds(6)

    ''' <summary>
    ''' This stub drops empty texts and ignores expirationDate, PredefinedNotificationTemplate and
    ''' UseWin8NotificationsIfAvailable. It always shows a plain WPF window near the bottom right of
    ''' the work area, whereas DevExpress can show a Windows toast notification when that option is
    ''' set and supported.
    ''' </summary>
    Public Function CreatePredefinedNotification(text1 As String, text2 As String, text3 As String, Optional image As ImageSource = Nothing, Optional expirationDate As Object = Nothing) As DevExpress.Mvvm.INotification
      Return New WindowNotification(Me, {text1, text2, text3}.Where(Function(t) Not String.IsNullOrEmpty(t)).ToArray(), image)
    End Function

    Private Class WindowNotification
      Implements DevExpress.Mvvm.INotification
      Private ReadOnly Service As NotificationService
      Private ReadOnly Texts As String()
      Private ReadOnly Image As ImageSource
      Private Window As Window
      Private Completion As TaskCompletionSource(Of DevExpress.Mvvm.NotificationResult)

      Public Sub New(service As NotificationService, texts As String(), image As ImageSource)
        Me.Service = service
        Me.Texts = texts
        Me.Image = image
      End Sub

      ''' <summary>Shows the window; a click gives Activated, closing it UserCanceled, the duration passing TimedOut.</summary>
      Public Function ShowAsync() As Task(Of DevExpress.Mvvm.NotificationResult) Implements DevExpress.Mvvm.INotification.ShowAsync
        Completion = New TaskCompletionSource(Of DevExpress.Mvvm.NotificationResult)
        Dim panel As New StackPanel With {.Margin = New Thickness(8)}
        For Each t In Texts
          panel.Children.Add(New TextBlock With {.Text = t, .TextWrapping = TextWrapping.Wrap})
        Next
        Dim content As New DockPanel
        If Image IsNot Nothing Then
          Dim img As New Controls.Image With {.Source = Image, .Width = 32, .Height = 32, .Margin = New Thickness(8)}
          DockPanel.SetDock(img, Dock.Left)
          content.Children.Add(img)
        End If
        content.Children.Add(panel)
        Dim area = SystemParameters.WorkArea
        Window = New Window With {.Content = content, .Width = 360, .SizeToContent = SizeToContent.Height, .WindowStyle = WindowStyle.ToolWindow,
                                  .ShowActivated = False, .Topmost = True, .ShowInTaskbar = False, .Title = Service.ApplicationId,
                                  .Left = area.Right - 370, .Top = area.Bottom - 120}
        AddHandler Window.MouseLeftButtonUp, Sub() Finish(DevExpress.Mvvm.NotificationResult.Activated)
        AddHandler Window.Closed, Sub() Completion.TrySetResult(DevExpress.Mvvm.NotificationResult.UserCanceled)
        Dim timer As New Threading.DispatcherTimer With {.Interval = Service.PredefinedNotificationDuration}
        AddHandler timer.Tick, Sub()
                                 timer.Stop()
                                 Finish(DevExpress.Mvvm.NotificationResult.TimedOut)
                               End Sub
        Window.Show()
        timer.Start()
        Return Completion.Task
      End Function

      Private Sub Finish(result As DevExpress.Mvvm.NotificationResult)
        Completion.TrySetResult(result)
        Window?.Close()
      End Sub

      Public Sub Hide() Implements DevExpress.Mvvm.INotification.Hide
        Finish(DevExpress.Mvvm.NotificationResult.ApplicationHidden)
      End Sub
    End Class
  End Class
End Namespace

Imports DevExpress.Mvvm
Imports DevExpress.Mvvm.UI

Public Module WindowsNotifications

    ''' <summary>
    ''' One shared service instance serves every call in this module, and each notification uses the
    ''' short-header, long-text template.
    ''' </summary>
    Private ReadOnly NotificationService As New NotificationService With {
        .UseWin8NotificationsIfAvailable = True,
        .ApplicationId = "xxx",
        .PredefinedNotificationTemplate = NotificationTemplate.ShortHeaderAndLongText
    }

    ''' <summary>
    ''' Passes Nothing as the handler, so clicking this notification does nothing.
    ''' </summary>
    Public Function Show(title As String, text As String) As Task
        Return Show(title, text, Nothing)
    End Function

    Public Function Show(title As String, text As String, onClick As Action) As Task
        ' The icon is Nothing when there is no current application.
        ' FromCurrentSynchronizationContext captures the caller's context, so the caller needs one
        ' (such as the UI thread), and onClick runs there. The returned task completes only after
        ' that continuation.
        Return NotificationService.CreatePredefinedNotification(title, text, Nothing, CronoApplication.Current?.Icono(), Nothing) _
                                  .ShowAsync() _
                                  .ContinueWith(Sub(task)
                                                    ' Any result other than Activated leaves onClick
                                                    ' uncalled.
                                                    If task.Result = NotificationResult.Activated AndAlso onClick IsNot Nothing Then
                                                        onClick()
                                                    End If
                                                End Sub, TaskScheduler.FromCurrentSynchronizationContext)
    End Function

End Module

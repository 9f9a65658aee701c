' Mirrors the shared busy state of CronoSqlExecutionRequest in this bar button's read-only IsBusy
' property. The constructor subscribes to the static IsBusyChanged event, and the handler copies
' each reported value onto the control through its dispatcher.
Imports System.Windows
Imports ValmeZo

Namespace Controls
    Public Class ExecutionHistoryBarButton
        Inherits DevExpress.Xpf.Bars.BarButtonItem

#Region "Dependency Properties"

        ''' <summary>
        ''' Registered read-only so that bindings and triggers can read IsBusy but only this class,
        ''' which holds the key, can change it; the default is False.
        ''' </summary>
        Private Shared ReadOnly IsBusyPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("IsBusy", GetType(Boolean), GetType(ExecutionHistoryBarButton), New FrameworkPropertyMetadata(False))
        Public Shared ReadOnly IsBusyProperty As DependencyProperty = IsBusyPropertyKey.DependencyProperty

        Public Property IsBusy As Boolean
            Get
                Return GetValue(IsBusyProperty)
            End Get
            Private Set
                SetValue(IsBusyPropertyKey, Value)
            End Set
        End Property

#End Region

        Public Sub New()
            InitializeComponent()
            AddHandler CronoSqlExecutionRequest.IsBusyChanged, New CronoSqlExecutionRequest.IsBusyChangedEventHandler(AddressOf OnExecutionStatusChanged)
        End Sub

        Private Sub OnExecutionStatusChanged(ByVal busy As Boolean)
            ' BeginInvoke queues the assignment on the control's own thread, because a dependency
            ' property can only be set there, whichever thread raises the event.
            Me.Dispatcher.BeginInvoke(Sub()
                                          IsBusy = busy
                                      End Sub)
        End Sub
    End Class
End Namespace

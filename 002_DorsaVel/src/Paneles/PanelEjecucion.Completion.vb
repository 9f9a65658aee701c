Imports ValmeZo

Namespace Paneles
Partial Public Class PanelEjecucion

    ''' <summary>
    ''' Shows the panel of the action (not modal); once the run ends, correctly or not, onComplete
    ''' (when given) receives the panel's status on the panel's thread.
    ''' </summary>
    Public Shared Sub Show(ByVal action As EngineAction, ByVal engineContext As EngineContext, ByVal onComplete As Action(Of ExecutionStatus))
        Dim panel = New PanelEjecucion(action, engineContext)
        If onComplete IsNot Nothing Then
            Dim handler As EngineAction.StatusChangedEventHandler = Nothing
            handler = Sub(a As EngineAction, status As ExecutionStatus)
                          If a.IsFinished Then
                              RemoveHandler action.StatusChanged, handler
                              panel.Dispatcher.BeginInvoke(Sub() onComplete(panel.Status))
                          End If
                      End Sub
            AddHandler action.StatusChanged, handler
        End If
        VentanaBase.MostrarVentanaNoModal(panel)
    End Sub

End Class
End Namespace

''' <summary>
''' Opens an engine action's log in the action log panel.
''' </summary>
Public Module ExtensionesDeEngineAction
    <System.Runtime.CompilerServices.Extension()>
    Public Sub ShowLog(action As Common.EngineAction)
        Paneles.PanelActionLog.Show(action)
    End Sub
End Module

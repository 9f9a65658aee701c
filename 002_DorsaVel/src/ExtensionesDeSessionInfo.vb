Imports Crono.Sql
Imports System.Windows
Imports System.Windows.Threading

Public Module ExtensionesDeSessionInfo

  <System.Runtime.CompilerServices.Extension()>
  Public Sub WaitIdle(session As SessionInformationItem)
    'Espero a que el hilo de la app esté idle. Esto es para detectar cosas asíncronas mal hechas tipo .Wait o .Result en tareas que usen Dispatchers.
    Dim iniWait As DateTime = DateTime.Now

    ' ApplicationIdle runs only after the dispatcher clears higher-priority work, so the item
    ' spans from iniWait to that moment. With no Application nothing is recorded.
    Application.Current?.Dispatcher.BeginInvoke(Sub()
                                                  Dim siWait As SessionInformationItem = SessionInformation.Add(iniWait, "WaitIdle")
                                                  siWait.EndTime = DateTime.Now
                                                  siWait.Parent = session
                                                  AddOrphanItems(siWait)
                                                End Sub, priority:=System.Windows.Threading.DispatcherPriority.ApplicationIdle)
  End Sub

  <System.Runtime.CompilerServices.Extension()>
  Public Sub AddOrphanItems(sessionItem As SessionInformationItem)
    ' An item still open is treated as ending now.
    If sessionItem.EndTime Is Nothing Then sessionItem.EndTime = DateTime.Now
    For Each si In SessionInformation.RootItems
      ' The bounds are strict: only root items starting inside the window are reparented, and
      ' ones at either boundary stay roots.
      If si.StartTime < sessionItem.EndTime AndAlso sessionItem.StartTime < si.StartTime Then
        si.Parent = sessionItem
      End If
    Next
  End Sub

End Module

Imports System.Windows
Imports ValmeZo

Public Module ExtensionesDeApplication

   <Runtime.CompilerServices.Extension()>
   Public Function GetActiveWindow(ByVal app As System.Windows.Application) As Window
      Try
            If app Is Nothing Then Return Nothing
            ' With no open windows the main window is returned, and that may itself be Nothing.
            If app.Windows.Count = 0 Then Return app.MainWindow
#Disable Warning BC42016
            ' Active windows sort first, and among equals the one later in app.Windows wins.
            Dim allWindows = app.Windows.CollectionItems(Of Window)
#Enable Warning BC42016
            ' Filter down to loaded windows wich have said to have focus
            ' and further if multiple windows are containers to the control with focus,
            ' pick the newer one (vis-a-vis order in app.Windows)
            Return allWindows.
            Where(Function(window) window.IsLoaded AndAlso window.Content IsNot Nothing).
            OrderByDescending(Function(window) window.IsActive).
            ThenByDescending(Function(window) allWindows.IndexOf(window)).
            FirstOrDefault()
        Catch ex As Exception
         ' Any exception goes to ExcepcionSilenciosa and Nothing is returned, so callers must
         ' handle Nothing.
         ex.ExcepcionSilenciosa
         Return Nothing
        End Try
   End Function

   ''' <summary>
   ''' Extesión que obtiene una lista de todas las ventanas actualmente
   ''' abiertas que presentan un error de Bindings o Datacontext sin
   ''' resolver
   ''' </summary>
   <Runtime.CompilerServices.Extension()>
   Public Function WindowsWithErrors(ByVal app As System.Windows.Application) As IEnumerable(Of Window)
      ' The query runs and is materialised with ToList on the dispatcher thread, so callers on
      ' other threads receive a finished list.
      Return app.Dispatcher.Invoke(Function()
#Disable Warning BC42016
                                      Dim allWindows = app.Windows.CollectionItems(Of Window)
#Enable Warning BC42016
                                      Return allWindows.
                                      Where(Function(window) Not window.IsLoaded AndAlso window.Content IsNot Nothing AndAlso
                                          window.IsVisible).
                                      OrderByDescending(Function(window) window.IsActive).
                                      ThenByDescending(Function(window) allWindows.IndexOf(window)).
                                      ToList
                                   End Function)
   End Function

#Region " Formularios compartidos "

#End Region

End Module

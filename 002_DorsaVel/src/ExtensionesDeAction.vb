' Runs actions under the WPF wait cursor; the overload that takes a parameter wraps the call in a
' lambda and delegates to the other overload.
Imports System.Windows

Public Module ExtensionesDeAction

#Region " Invokations "

   <Runtime.CompilerServices.Extension()>
   Public Sub InvokeConWaitCursor(ByVal action As Action(Of Object), ByVal parameter As Object)
      InvokeConWaitCursor(Sub() action.Invoke(parameter))
   End Sub

   <Runtime.CompilerServices.Extension()>
   Public Sub InvokeConWaitCursor(ByVal action As Action)
      Dim previousCursor = Input.Mouse.OverrideCursor
      Input.Mouse.OverrideCursor = Input.Cursors.Wait
      Try
         action.Invoke()
      Finally
         ' The restore sits in Finally, so an exception from the action does not leave the wait
         ' cursor in place.
         Input.Mouse.OverrideCursor = previousCursor
      End Try
   End Sub

#End Region

End Module

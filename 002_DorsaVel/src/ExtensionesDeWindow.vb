' Shows a window owned by the active window so it opens in front, then drops that ownership on the
' next dispatcher pass.
Imports System.Runtime.CompilerServices
Imports System.Windows

Public Module ExtensionesDeWindow

#Region "Funciones públicas"
    <Extension>
    Public Sub ShowEnsuringNotBehind(v As Window)
        v.Owner = SydadexApplication.Current?.GetActiveWindow

        v.Show()
        v.Dispatcher.BeginInvoke(Sub() v.Owner = Nothing)
    End Sub
#End Region

End Module

' Calendar popup for picking a value: each change of the selected dates raises the
' selection-changed notification, and a double-click raises its notification only when it lands on
' a day cell.
Imports System.Windows.Input
Imports DevExpress.Xpf.Editors.DateNavigator.Controls
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Core.Native

Namespace Reports
Public Class PopupCalendario : Inherits PopUpSeleccionValor

    Sub New()
        InitializeComponent()
        AddHandler calendario.SelectedDatesChanged, Sub(s, e) RaiseSeleccionadoCambiado()
    End Sub
    Private Sub Calendario_DoubleClick(sender As Object, e As MouseButtonEventArgs) Handles calendario.MouseDoubleClick
        Dim d = LayoutHelper.FindParentObject(Of DateNavigatorCalendarCellButton)(e.OriginalSource)
        If d IsNot Nothing Then
            RaiseDobleClick()
        End If

    End Sub
End Class
End Namespace

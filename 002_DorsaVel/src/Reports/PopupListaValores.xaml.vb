' List-based value popup that passes its LOV control's selection-changed and list double-click
' events on through the base class's events.
Imports ValmeZo
Imports Crono.Sql
Imports System.Windows
Imports Slyce.Common.Enumarables
Imports DevExpress.Xpf.Bars
Imports System.Windows.Controls.Primitives
Imports DevExpress.Xpf.Core

Namespace Reports
    Partial Public Class PopupListaValores
        Inherits PopUpSeleccionValor

        Public Sub New()
            InitializeComponent()
            AddHandler LOV.SeleccionadoCambiado, Sub() RaiseSeleccionadoCambiado()
            AddHandler LOV.ListaDobleClick, Sub() RaiseDobleClick()
        End Sub

    End Class
End Namespace

' Ribbon tab content; ActualizarDataContext runs after InitializeComponent, so the items it loaded
' receive the tab's DataContext.
Imports DorsaVel.SydadexApplication

Namespace View
Public Class RibbonAccionesEjecutarSQL
    Inherits TabCustomRibbonBase

    Public Sub New(tab As TabBase)
        MyBase.New(tab)
        InitializeComponent()
        Me.ActualizarDataContext()
    End Sub

End Class
End Namespace

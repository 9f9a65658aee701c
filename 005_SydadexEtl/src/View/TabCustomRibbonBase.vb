' Ribbon item list tied to a tab; whenever the tab's DataContext changes, every item in the list
' is given the same DataContext.
Imports System.Collections.Generic
Imports DevExpress.Xpf.Bars
Imports System.Windows
Imports DorsaVel

Namespace View
Public Class TabCustomRibbonBase : Inherits List(Of BarItem)

    Private WithEvents Tab As TabBase

    Public Sub New()
    End Sub

    Public Sub New(tab As TabBase)
        Me.Tab = tab
    End Sub

    Protected Sub ActualizarDataContext() Handles Tab.DataContextChanged
        For Each bi In Me
            bi.DataContext = Tab.DataContext
        Next
    End Sub

End Class
End Namespace

' Resolves every item the DevExpress dock layout manager asks about to the same target name,
' "tabControl", whatever the owner or item.
Imports System.Windows
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Docking.Base

Namespace View
Public Class MVVMSerializationLayoutAdapter
    Implements ILayoutAdapter

    Private Function Resolve(ByVal owner As DockLayoutManager, ByVal item As Object) As String Implements ILayoutAdapter.Resolve
        Return "tabControl"
    End Function
End Class
End Namespace

' Selects the node in a control's catalog tree whose object Guid matches the item's Guid, after
' notifying the control. It does nothing when there is no tree.
Imports ValmeZo
Imports Sydadex.Sql
Imports System.Windows.Controls

Namespace Reports
Public Module ExtensionesDeIControlWithCatalogView

    Public Sub FindBusinessItem(control As IControlWithCatalogView, item As ICommonBusinessItem)

        Dim catalog As TreeView = control.TreeViewCatalog
        If catalog Is Nothing Then Return
        control.OnLocalizeBussinesItem()
        catalog.SelectNode(Of NodoSydadexBase)(Function(n As NodoSydadexBase) n.Objeto.Guid = item.Guid)

    End Sub

End Module
End Namespace

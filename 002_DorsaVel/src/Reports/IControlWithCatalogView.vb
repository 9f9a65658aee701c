' Contract for controls that expose a catalog TreeView and an OnLocalizeBussinesItem hook.
Imports System.Windows.Controls

Namespace Reports

    Public Interface IControlWithCatalogView

        Sub OnLocalizeBussinesItem()

        Function TreeViewCatalog() As TreeView

    End Interface

End Namespace

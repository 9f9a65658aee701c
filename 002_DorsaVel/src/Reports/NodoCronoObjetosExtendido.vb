' Catalog node whose children are built as NodoCronoObjetoExtendido nodes. Each child receives a
' business item receiver and a folder-dragging flag, and the flag defaults to False.
Namespace Reports
    Public Class NodoCronoObjetosExtendido
        Inherits NodoCronoObjetos

        Public Sub New(cat As Common.ICommonCatalog, receptor As IBusinessItemReceiver)
            Me.New(cat, receptor, False)
        End Sub
        Public Sub New(cat As Common.ICommonCatalog, receptor As IBusinessItemReceiver, allowDragFolders As Boolean)
            MyBase.New(cat)
            ConstructorNodos = Function(ob) New NodoCronoObjetoExtendido(ob, receptor, allowDragFolders)
        End Sub

    End Class
End Namespace

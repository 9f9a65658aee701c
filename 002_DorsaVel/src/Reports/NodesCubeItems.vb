' Container node for a list of cube elements and the base of NodeCubeItem. Each element is shown
' as a NodeCubeItem child. Tree additions, inserts and removals are written into the protected
' CubeItems list. Dropped business items or catalog nodes become new cube elements. The node
' itself is not droppable but offers a New Folder command.
Imports DevExpress.Xpf.NavBar
Namespace Reports
    Public Class NodesCubeItems
        Inherits Nodo
        Implements INodeContainer(Of ICubeItem)
        Implements INodeContainerCustomChooseItemOf(Of ICubeItem, ICommonBusinessItem)
        Implements INodeContainerCustomChooseItemOf(Of ICubeItem, NodoCronoBase)

        ''' <summary>
        ''' Shared with NodeCubeItem, which replaces or clears it. The model methods act on whatever
        ''' list it holds at the time.
        ''' </summary>
        Protected CubeItems As List(Of ICubeItem)

        Protected ReadOnly NewFolderCommand As New Comando(ValmeZo.Language.Literals.NewFolder, Sub() NewFolder(), Nothing) With {
            .Icono = Recursos.BitmapImage("/Resources/img/16x16/folder.png")}

        Public Sub New(items As List(Of ICubeItem))
            Dropable = False
            CubeItems = items
            Comandos = {NewFolderCommand}

            ConstructorNodos = Function(ci) New NodeCubeItem(ci)
            ' This getter captures the list passed in rather than the field, which is why
            ' NodeCubeItem sets its own getter.
            ObtenedorHijos = Function() items
        End Sub

        Private Sub NewFolder()
            Dim ci As New CubeItem
            ' The new folder is added only when the properties dialog is confirmed.
            If Paneles.VentanaBase.MostrarVentana(New PanelCubeItemProperties(ci)) Then
                Me.AddNewChild(ci)
            End If
        End Sub

        Public Sub AddItemInModel(item As ICubeItem) Implements INodeContainer(Of ICubeItem).AddItemInModel
            CubeItems.Add(item)
        End Sub
        Public Sub InsertItemInModel(item As ICubeItem, indexItem As ICubeItem) Implements INodeContainer(Of ICubeItem).InsertItemInModel
            ' Inserts before the reference element. If that element is absent, IndexOf gives -1
            ' and List.Insert throws ArgumentOutOfRangeException.
            CubeItems.Insert(CubeItems.IndexOf(indexItem), item)
        End Sub
        Public Sub RemoveItemFromModel(item As ICubeItem) Implements INodeContainer(Of ICubeItem).RemoveItemFromModel
            CubeItems.Remove(item)
        End Sub

        Public Function ChooseItem(obj As ICommonBusinessItem) As ICubeItem Implements INodeContainerCustomChooseItemOf(Of ICubeItem, ICommonBusinessItem).ChooseItem
            Return New CubeItem(obj)
        End Function

        Public Function ChooseItem(obj As NodoCronoBase) As ICubeItem Implements INodeContainerCustomChooseItemOf(Of ICubeItem, NodoCronoBase).ChooseItem
            ' Wraps the object held by the dropped catalog node.
            Return New CubeItem(obj.Objeto)
        End Function
    End Class
End Namespace

' Tree node for one cube element, which is either a folder that holds further elements or a leaf
' item. It reuses the container's child-list handling by passing the item's Subitems as that list,
' and adds in-place rename, a properties dialog and confirmed deletion. A childless folder keeps
' Subitems as Nothing. Before a child operation the node creates an empty list and points both the
' item and the inherited CubeItems field at it. After the operation it clears both again if the
' list ended empty.
Imports DevExpress.Xpf.NavBar
Namespace Reports
    Public Class NodeCubeItem
        Inherits NodesCubeItems
        Implements INodeReorganizable(Of CubeItem)
        Implements INodeContainerOnItemOperations(Of ICubeItem)
        Implements INodeContainerRejectChildren(Of ICubeItem)

        Private ReadOnly Property CubeItem As CubeItem Implements INodeReorganizable(Of CubeItem).Item

        Public ReadOnly Property RejectChildrenByDefault As Boolean Implements INodeContainerRejectChildren(Of ICubeItem).RejectChildrenByDefault
        Public ReadOnly Property RejectChildrenInAnyCase As Boolean Implements INodeContainerRejectChildren(Of ICubeItem).RejectChildrenInAnyCase

        Private ReadOnly PropertiesCommand As Comando
        Private ReadOnly RemoveCommand As Comando
        Private ReadOnly RemoveSelectedCommand As Comando

        ''' <summary>
        ''' A folder takes children (its Subitems) and drops; an item does not. The text is the item's
        ''' name, editable in place; Delete and the menu remove it after asking.
        ''' </summary>
        Public Sub New(item As ICubeItem)
            MyBase.New(item.Subitems)
            ' The item must be a concrete CubeItem, or DirectCast throws.
            _CubeItem = DirectCast(item, CubeItem)
            Dim isFolder = item.IsFolder
            Dropable = isFolder
            ' Leaves reject children both by default and in any case, so nothing can be placed
            ' under them.
            _RejectChildrenByDefault = Not isFolder
            _RejectChildrenInAnyCase = Not isFolder
            UpdateText()
            Icono = If(isFolder, Recursos.BitmapImage("/Resources/img/16x16/folder.png"), TryCast(item.Expression, SydadexExpression)?.Icon)
            AllowEdit = True
            UpdateTextSource = AddressOf ChangeCubeName
            PropertiesCommand = New Comando(ValmeZo.Language.Literals.Properties, Sub() Properties(), Nothing)
            RemoveCommand = New Comando(ValmeZo.Language.Literals.Delete, Sub() RemoveAsking(), Nothing)
            ' A separate command instance serves the selection group and the Delete key, running
            ' the same confirmed removal.
            RemoveSelectedCommand = New Comando(ValmeZo.Language.Literals.Delete, Sub() RemoveAsking(), Nothing)
            ' Only folders offer the New Folder command inherited from the container.
            Comandos = If(isFolder, {NewFolderCommand, PropertiesCommand, RemoveCommand}, {PropertiesCommand, RemoveCommand})
            ComandosGrupoSeleccionado = {RemoveSelectedCommand}
            ComandoSup = RemoveSelectedCommand
            ComandoDobleClick = PropertiesCommand
            ' The children are read from the item itself, whose Subitems list is replaced when the
            ' first child is added or the last one removed.
            ObtenedorHijos = Function() Me.CubeItem.Subitems.EmptyIfNull
        End Sub

        Private Sub ChangeCubeName(newName As String)
            Me.CubeItem.Name = newName
            ' Once renamed by hand, the name is no longer flagged as automatic.
            Me.CubeItem.AutomaticName = False
        End Sub
        Private Sub UpdateText()
            Texto = Me.CubeItem.Name
        End Sub

        Private Sub Properties()
            ' The label is refreshed only when the dialog returns True, since the panel may have
            ' changed the name.
            If Paneles.VentanaBase.MostrarVentana(New PanelCubeItemProperties(Me.CubeItem)) Then
                UpdateText()
            End If
        End Sub

        Private Sub RemoveAsking()
            Dim selected = TreeView.SelectedItems(Of NodeCubeItem).ToList
            ' With several NodeCubeItem nodes selected, one question covers them all and each
            ' removes itself. Otherwise the question names this node as a folder or element,
            ' quoting its text.
            If selected.Count > 1 Then
                If UserInteraction.Question(ValmeZo.Language.Literals.AskWantDeleteAllSelectedCubeElements) Then
                    For Each node In selected
                        node.RemoveFromParent()
                    Next
                End If
            ElseIf UserInteraction.Question(String.Format(ValmeZo.Language.Literals.AskWantRemoveParameterParameterBetweenQuotes, If(Me.CubeItem.IsFolder, ValmeZo.Language.Literals.TheFolderLowerCase, ValmeZo.Language.Literals.TheCubeElementLowerCase), Texto)) Then
                Me.RemoveFromParent()
            End If
        End Sub

        Private Sub CreateNewListOfSubItemsIfNeeded()
            If Me.CubeItem.Subitems Is Nothing Then
                ' The inherited CubeItems field must share this list, because the add, insert and
                ' remove methods write to CubeItems, not to Subitems.
                Me.CubeItem.Subitems = New List(Of ICubeItem)
                CubeItems = Me.CubeItem.Subitems
            End If
        End Sub

        Public Sub OnItemOperationStarted() Implements INodeContainerOnItemOperations(Of ICubeItem).OnItemOperationStarted
            CreateNewListOfSubItemsIfNeeded()
        End Sub

        Public Sub OnItemOperationCompleted() Implements INodeContainerOnItemOperations(Of ICubeItem).OnItemOperationCompleted
            ' Assumes OnItemOperationStarted ran first, so CubeItems is not Nothing here.
            If CubeItems.Count = 0 Then
                CubeItems = Nothing
                Me.CubeItem.Subitems = Nothing
            End If
        End Sub

    End Class
End Namespace

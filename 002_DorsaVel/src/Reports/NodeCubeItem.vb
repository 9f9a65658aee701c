Imports DevExpress.Xpf.NavBar
Namespace Reports
    ''' <summary>
    ''' Node for one cube item or folder. Its children live in the item's Subitems, which stays
    ''' Nothing while it has none.
    ''' </summary>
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

        Private Sub ChangeCubeName(newName As String)
            Me.CubeItem.Name = newName
            ' A name set by the user turns off automatic naming.
            Me.CubeItem.AutomaticName = False
        End Sub
        Private Sub UpdateText()
            Texto = Me.CubeItem.Name
        End Sub

        Private Sub Properties()
            If Paneles.VentanaBase.MostrarVentana(New PanelCubeItemProperties(Me.CubeItem)) Then
                UpdateText()
            End If
        End Sub

        Private Sub RemoveAsking()
            ' With several cube nodes selected, one confirmation removes all of them. Otherwise
            ' only this node is removed, after asking with its name and kind.
            Dim selected = TreeView.SelectedItems(Of NodeCubeItem).ToList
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
            ' CubeItems is pointed at the new list so adds and inserts write into this item's
            ' Subitems.
            If Me.CubeItem.Subitems Is Nothing Then
                Me.CubeItem.Subitems = New List(Of ICubeItem)
                CubeItems = Me.CubeItem.Subitems
            End If
        End Sub

        Public Sub OnItemOperationStarted() Implements INodeContainerOnItemOperations(Of ICubeItem).OnItemOperationStarted
            ' Runs when a child operation starts, so CubeItems is not Nothing while items are
            ' added.
            CreateNewListOfSubItemsIfNeeded()
        End Sub

        Public Sub OnItemOperationCompleted() Implements INodeContainerOnItemOperations(Of ICubeItem).OnItemOperationCompleted
            ' A childless item goes back to Subitems = Nothing rather than keeping an empty list.
            If CubeItems.Count = 0 Then
                CubeItems = Nothing
                Me.CubeItem.Subitems = Nothing
            End If
        End Sub

    End Class
End Namespace

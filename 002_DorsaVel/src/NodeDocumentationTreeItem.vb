Imports ValmeZo

''' <summary>
''' Tree node that wraps one documentable item and reads the item's name and icon when it is built.
''' </summary>
Public Class NodeDocumentationTreeItem
  Inherits Nodo

  Private _Item As IDocumentableTreeItem
  Public ReadOnly Property Item As IDocumentableTreeItem
    Get
      Return _Item
    End Get
  End Property

  Sub New(doc As IDocumentableTreeItem)

    _Item = doc
    Texto = doc.Name
    Icono = doc.DocumentationIcon

  End Sub

End Class

Public Class NodeDocumentationTreeItemContainer
  Inherits NodeDocumentationTreeItem

  Sub New(container As IDocumentableTreeItemContainer)

    MyBase.New(container)
    MostrarComoPadre = True
    AutoExpandir = True
    ' Containers nested inside containers become container nodes too. Other items become leaf
    ' nodes.
    ConstructorNodos = Function(item As IDocumentableTreeItem) NodeConstructor(item)
    ' The lambda reads container.DocumentationItems each time it is invoked, so the children are
    ' not captured here.
    ObtenedorHijos = Function() container.DocumentationItems

  End Sub

  Private Function NodeConstructor(item As IDocumentableTreeItem) As Nodo

    If TypeOf item Is IDocumentableTreeItemContainer Then
      ' Passing item requires an implicit narrowing conversion to the container interface, which
      ' the TypeOf check above guarantees will succeed.
      Return New NodeDocumentationTreeItemContainer(item)
    Else
      Return New NodeDocumentationTreeItem(item)
    End If

  End Function

End Class

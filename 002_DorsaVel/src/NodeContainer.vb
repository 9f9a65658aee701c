' Tree nodes that accept drops and forward add, insert and remove requests to an IContainer model.
' NodeReorganizableContainer is for items that are containers of their own type, and it gives the
' container back as that item type through Item.
Imports Crono.Sql
Imports System.ComponentModel
Imports ValmeZo

Public Class NodeContainer(Of T)
    Inherits Nodo
    Implements INodeContainer(Of T)

    Public Property Container As IContainer(Of T)

    Public Sub New(container As IContainer(Of T))
        Me.Container = container
        MyBase.AllowDrop = True
    End Sub

    Public Sub AddItemInModel(item As T) Implements INodeContainer(Of T).AddItemInModel
        Container.AddItem(item)
    End Sub

    Public Sub InsertItemInModel(item As T, indexItem As T) Implements INodeContainer(Of T).InsertItemInModel
        Container.InsertItem(item, indexItem)
    End Sub

    Public Sub RemoveItemFromModel(item As T) Implements INodeContainer(Of T).RemoveItemFromModel
        Container.RemoveItem(item)
    End Sub

End Class

Public Class NodeReorganizableContainer(Of T As IContainer(Of T))
    Inherits NodeContainer(Of T)
    Implements INodeReorganizable(Of T)

    Public ReadOnly Property Item As T Implements INodeReorganizable(Of T).Item
        Get
            ' Returns the object passed to the constructor, already a T, unless Container has
            ' since been set to another object.
            Return DirectCast(CObj(Container), T)
        End Get
    End Property

    Public Sub New(container As T)
        MyBase.New(container)
    End Sub

End Class

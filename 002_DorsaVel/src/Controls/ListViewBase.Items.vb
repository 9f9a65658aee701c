Imports System.Collections.ObjectModel

Namespace Controls
Partial Public MustInherit Class ListViewBase(Of T)

    ''' <summary>
    ''' The items of the list (DataTarget) under the name of their dependency property, the one
    ''' the views bind.
    ''' </summary>
    Public Property Items As ObservableCollection(Of T)
        Get
            Return DataTarget
        End Get
        Set(value As ObservableCollection(Of T))
            DataTarget = value
        End Set
    End Property

    ''' <summary>
    ''' Adds an item to the list, as a new item made by CreateNewItem is added.
    ''' </summary>
    Public Sub AddItem(item As T)
        DataTarget.Add(item)
        OnItemsCollectionChanged()
    End Sub

End Class
End Namespace

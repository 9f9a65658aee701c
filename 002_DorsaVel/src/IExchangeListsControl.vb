' A sortable list control exposes its observable target collection, and the exchange variant adds
' a settable source collection.
Imports System.Collections.ObjectModel

Public Interface ISortableListControl(Of T)

    ReadOnly Property DataTarget As ObservableCollection(Of T)

End Interface

Public Interface IExchangeListsControl(Of T)
    Inherits ISortableListControl(Of T)

    Property DataSource As ObservableCollection(Of T)

End Interface

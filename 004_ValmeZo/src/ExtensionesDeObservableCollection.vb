Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices

''' <summary>
''' Adds an extension method that runs an action on each ObservableCollection item, in collection
''' order.
''' </summary>
Public Module ExtensionesDeObservableCollection
    <Extension>
    Public Sub ForEach(Of TSource)(collection As ObservableCollection(Of TSource), action As Action(Of TSource))
        ' Adding or removing items inside the action makes this loop throw.
        For Each item In collection
            action.Invoke(item)
        Next
    End Sub
End Module

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo.Apartados
Imports CronoSQL.Apartados
Imports DevExpress.Mvvm.UI
Imports ValmeZo
Imports Crono.Sql

''' <summary>
''' Helper para intercambiar la posción de los elementos que se muestran en un <see cref="ListView"/>.
''' </summary>
''' <remarks>
''' Requisitos a cumplir para utilizarlo:
''' * El control a implementar solo puede recibir elementos heredados de <see cref="T:ElementoLista"/>
''' * El recibir ordenes de drag/drop: <code>ctl.AllowDrop = True</code>
''' </remarks>
Public Class SortableListHelper(Of T)
    Private ReadOnly Control As ISortableListControl(Of T)
    Protected DragDropHelper As DragDropHelper
    Protected WithEvents ListViewTarget As ListView

    Protected Overridable Sub ListView_PreviewMouseMove(sender As Object, e As Input.MouseEventArgs) Handles ListViewTarget.PreviewMouseMove
        Dim listView = CType(sender, ListView)
        ' Si estamos arrastrando el objeto...
        If DragDropHelper.CanDoDragDrop(e) AndAlso listView.SelectedItem IsNot Nothing Then
            ' Listbox inicia el drag/drop indicando la lista de elementos seleccionados
            DragDropHelper.DoDragDrop(GetType(IList), listView.SelectedItems)
        End If
    End Sub

    Protected Overridable Function GetNewPosition(e As DragEventArgs) As Integer
        Dim position = 0
        ' e.OriginalSource is the element under the pointer; its DataContext is the row's item, so
        ' only a row holding a T gives a target position.
        If e.OriginalSource IsNot ListViewTarget AndAlso TypeOf e.OriginalSource Is FrameworkElement AndAlso TypeOf DirectCast(e.OriginalSource, FrameworkElement).DataContext Is T Then
            Dim targetItem = DirectCast(e.OriginalSource, FrameworkElement).DataContext
            ' A target item not found in DataTarget leaves the position at 0, the start of the
            ' list.
            If Control.DataTarget.Contains(targetItem) Then
                position = Control.DataTarget.IndexOf(targetItem)
            End If
        Else
            ' Dropping on the ListView itself or on anything that is not a T row sends the items
            ' to the last position.
            position = Control.DataTarget.Count - 1
        End If
        Return position
    End Function

    Protected Overridable Sub PerformAction(item As Object, position As Integer)
        ' Items not already in DataTarget are skipped, so a drop never adds items to the list.
        If Control.DataTarget.Contains(item) Then
            Control.DataTarget.Move(Control.DataTarget.IndexOf(item), position)
        End If
    End Sub

    Private Sub ListViewTarget_Drop(sender As Object, e As DragEventArgs) Handles ListViewTarget.Drop
        Dim data As Object = DragDropHelper.DraggingObject
        ' Drops are handled only when the dragged object is an IList whose FirstNotNull() is a T;
        ' other payloads are ignored.
        If TypeOf data Is IList AndAlso TypeOf CType(data, IList).FirstNotNull(Of Object)() Is T Then
            Dim objects = CType(data, IList)
            Dim dropPosition = GetNewPosition(e)
            Dim dropObjects = objects.ToList(Of Object)()
            ' Moving the items last to first, each just ahead of the ones already moved, keeps the
            ' selection's order. After the first, an item from before that index frees a place as it
            ' leaves, so it goes one index lower.
            dropObjects.Reverse()
            For Each dataObject In dropObjects
                If dataObject IsNot dropObjects(0) AndAlso Control.DataTarget.Contains(dataObject) AndAlso Control.DataTarget.IndexOf(dataObject) < dropPosition Then dropPosition -= 1
                PerformAction(dataObject, dropPosition)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="control">Control que implementa <see cref="ISortableListControl(Of T)"/></param>
    ''' <param name="listViewTarget">Control <see cref="ListView"/> que está en en interior de <paramref name="control"/></param>
    Sub New(control As ISortableListControl(Of T), listViewTarget As ListView)
        Me.ListViewTarget = listViewTarget
        Me.ListViewTarget.AllowDrop = True
        Me.Control = control
        DragDropHelper = New DragDropHelper(control, Function() True)
    End Sub

End Class

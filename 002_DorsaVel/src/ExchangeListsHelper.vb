''' <summary>
''' Moves items between a control's source and target lists by double-click or by dragging, building
''' on the inherited sortable-list handling of the target. The list view a drag starts from is kept
''' in DragSource, and GetNewPosition and PerformAction branch on it. Source items not already in
''' DataTarget are inserted at the computed position and removed from DataSource; they are appended
''' unless dropped over an item of type T. Drags within the target use base reordering. Drops on the
''' source list from the target move every dragged item back. Selections are copied with ToList
''' first, since moving items changes them.
''' </summary>
Public Class ExchangeListsHelper(Of T)
    Inherits SortableListHelper(Of T)

#Region "Propiedades"
    Private WithEvents ListViewSource As ListView
    Private Control As IExchangeListsControl(Of T)
    Private DragSource As ListView
#End Region

#Region "Constructor"
    Public Sub New(
                  control As IExchangeListsControl(Of T),
                  listViewSource As ListView,
                  listViewTarget As ListView
                  )
        MyBase.New(control, listViewTarget)
        Me.ListViewSource = listViewSource
        Me.ListViewSource.AllowDrop = True
        Me.Control = control
        Me.DragDropHelper = New DragDropHelper(control,
                                               Function() True
                                              )
    End Sub
#End Region

#Region "Métodos públicos"
    Public Sub AddSelectedItemsToTarget() Handles ListViewSource.MouseDoubleClick
        For Each item In ListViewSource.SelectedItems.ToList(Of Object)
            Control.DataTarget.Add(item)
            Control.DataSource.Remove(item)
        Next
    End Sub
    Public Sub RemoveSelectedItemsFromTarget() Handles ListViewTarget.MouseDoubleClick
        For Each item In ListViewTarget.SelectedItems.ToList(Of Object)
            Control.DataTarget.Remove(item)
            Control.DataSource.Add(item)
        Next
    End Sub
#End Region

#Region "Eventos"
#Region "List views"
    Protected Overrides Sub ListView_PreviewMouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles ListViewSource.PreviewMouseMove

        Dim listView As ListView = sender

        If DragDropHelper.CanDoDragDrop(e) AndAlso listView.SelectedItem IsNot Nothing Then
            DragSource = listView

            DragDropHelper.DoDragDrop(GetType(IList), listView.SelectedItems)
        End If
    End Sub
    Protected Overrides Function GetNewPosition(e As System.Windows.DragEventArgs) _
                                                As Integer

        If DragSource Is ListViewTarget OrElse
           (TypeOf e.OriginalSource Is FrameworkElement AndAlso
            TypeOf CType(e.OriginalSource, FrameworkElement).DataContext Is T) Then
            Return MyBase.GetNewPosition(e)
        End If

        Return Control.DataTarget.Count

    End Function
    Protected Overrides Sub PerformAction(item As Object,
                                          position As Integer
                                         )
        If DragSource Is ListViewSource Then
            If Not DirectCast(Control.DataTarget, IEnumerable).Contains(item) Then
                Control.DataTarget.Insert(position, item)
                Control.DataSource.Remove(item)
            End If
        ElseIf DragSource Is ListViewTarget Then
            MyBase.PerformAction(item, position)
        End If
    End Sub
#End Region

#Region "SourceList"
    Private Sub ListViewSource_Drop(sender As Object,
                                    e As DragEventArgs
                                   ) Handles ListViewSource.Drop

        Dim dragObject As Object = DorsaVel.DragDropHelper.DraggingObject
        If DragSource Is ListViewTarget AndAlso
           TypeOf dragObject Is IList AndAlso
           TypeOf DirectCast(dragObject, IList).FirstNotNull(Of Object) Is T Then
            Dim list As IList = dragObject
            For Each item In list.ToList(Of Object)
                RemoveFromTarget(item)
            Next
        End If
    End Sub
    Private Sub RemoveFromTarget(obj As T)
        Control.DataTarget.Remove(obj)
        Control.DataSource.Add(obj)
    End Sub
#End Region
#End Region

End Class

' Reads from DevExpress data grids: single-cell reads that never throw, collecting selected or all
' DataRows, saving only the format conditions from a grid layout, and managing the custom total
' summary tied to a QueryColumnViewModel. Row collection starts from SelectedItems or the
' ItemsSource view and expands selected group rows recursively. It ends in NotDeletedRows, which
' keeps only DataRows that are not deleted. SerializeFormatConditions and
' OnAllowPropertySerialization work as a pair through a serializer event handler attached only
' while the layout is saved.
Imports ValmeZo
Imports Crono.Sql
Imports DevExpress.Xpf.Core.Serialization
Imports DevExpress.Xpf.Grid
Imports System.Runtime.CompilerServices

Public Module ExtensionesDeGridControl

    <Extension>
    <MethodImpl(MethodImplOptions.AggressiveOptimization)>
    Public Function GetCellValue(grid As GridControl, cell As GridCell) As Object
        Try
            ' Negative row handles, which the grid uses for group and special rows, have no data
            ' cell and report DBNull like an empty cell.
            If cell.Column Is Nothing OrElse cell.RowHandle < 0 Then
                Return DBNull.Value
            End If
            ' Calls the grid's own two-argument overload, not this extension.
            Return grid.GetCellValue(cell.RowHandle, cell.Column)
        Catch ex As Exception
            ' Any failure is passed to ExcepcionSilenciosa and reported as DBNull, so callers
            ' cannot tell an error from a null value.
            ex.ExcepcionSilenciosa
            Return DBNull.Value
        End Try
    End Function

    <Extension>
    Public Function SerializeFormatConditions(grid As GridControl) As String
        'Necesito poner aquí handler y quitarlo (devolverlo al dataControl) para que no interfiera con el grid normal
        Dim handler As New AllowPropertyEventHandler(AddressOf OnAllowPropertySerialization)
        ' The handler is attached only for the duration of this save, so other layout saves on the
        ' same grid keep all their properties.
        grid.AddHandler(DXSerializer.AllowPropertyEvent, handler)

        Dim stream As New IO.MemoryStream
        grid.SaveLayoutToStream(stream)

        grid.RemoveHandler(DXSerializer.AllowPropertyEvent, handler)

        Return stream.ReadString
    End Function

    Private Sub OnAllowPropertySerialization(sender As Object, e As AllowPropertyEventArgs)
        ' Every property except one named exactly FormatConditions is refused, so the saved layout
        ' holds only format conditions.
        e.Allow = e.Property.Name = "FormatConditions"
    End Sub

    ''' <summary>
    ''' Obtiene todas las filas seleccionadas. Esto incluye las que están dentro de grupos (sin importar la profundidad).
    ''' </summary>
    ''' <param name="grid">Grilla de donde obtener las columnas.</param>
    ''' <returns>Array con las filas enteras.</returns>
    <Extension>
    Public Function GetSelectedRows(grid As DataControlBase) As IEnumerable(Of DataRow)
        Dim selectedItems As IEnumerable(Of Object) = grid.SelectedItems
        If TypeOf grid Is GridControl Then
            Dim grid_ = DirectCast(grid, GridControl)
            'Necesito obtener todos los elementos de todas las filas que esten expandidas.
            'Para esto obtengo los RowHandles de las filas agrupadas (si hay un grupo expandido, van a haber muchas filas que son hijos suyos)
            Dim list As New List(Of Object)
            ' Only group rows in the selection need expanding; ordinary selected rows are already
            ' in SelectedItems.
            Dim groupHandles = grid.GetSelectedRowHandles.Where(Function(rowHandle) grid_.IsGroupRowHandle(rowHandle)).ToList
            If groupHandles.IsNotNullOrEmpty Then
                For Each groupHandle In groupHandles
                    list.AddRange(GetRowViewsFromGroupRowHandle(grid_,
                                                            groupHandle))
                Next
                ' Group children come first, followed by the original selection. A row reached
                ' both ways appears twice, since nothing removes duplicates.
                selectedItems = list.Concat(selectedItems).ToList
            End If
        End If
        Return NotDeletedRows(selectedItems)
    End Function

    <Extension>
    Public Function GetAllRows(grid As DataControlBase) As IEnumerable(Of DataRow)
        Dim dataView As DataView = Nothing
        If TypeOf grid.ItemsSource Is DataTable Then
            ' A DataTable is read through its DefaultView, so the returned rows follow that view's
            ' current filter and sort.
            dataView = CType(grid.ItemsSource, DataTable).DefaultView
        ElseIf TypeOf grid.ItemsSource Is DataView Then
            dataView = CType(grid.ItemsSource, DataView)
        End If
        If dataView IsNot Nothing Then
            Return NotDeletedRows(dataView)
        Else
            ' Any other ItemsSource type, or none, gives an empty result rather than Nothing.
            Return {}
        End If
    End Function

    ''' <summary>
    ''' Obtiene todas las filas seleccionadas y que no estén DELETED.
    ''' </summary>
    ''' <param name="rows">Filas seleccionadas.</param>
    ''' <returns>Sólo las filas que no poseen RowState DELETED.</returns>
    Private Function NotDeletedRows(rows As IList) As IEnumerable(Of DataRow)
        ' Items that are not DataRowView are dropped. ToList makes the result a fixed list,
        ' unaffected by later changes to the source list.
        Return (From item In rows.Cast(Of Object)
                Where TypeOf item Is DataRowView
                Let drv = DirectCast(item, DataRowView)
                Where Not drv.Row.RowState = DataRowState.Deleted
                Select drv.Row).ToList
    End Function

    <Extension>
    Public Function GetDefaultTotalSummary(grid As GridControl, col As Wpf.Reports.QueryColumnViewModel) As GridSummaryItem
        ' Returns Nothing unless a summary for the column's AliasInterno exists and is of Custom
        ' type.
        Return (From s In grid.TotalSummary.Cast(Of Object)
                Select s = DirectCast(s, GridSummaryItem) Where s.FieldName.Equals(col.AliasInterno) AndAlso s.SummaryType = DevExpress.Data.SummaryItemType.Custom).FirstOrDefault
    End Function

    <Extension>
    Public Sub AddDefaultTotalSummaryIfNotExists(grid As GridControl, col As Wpf.Reports.QueryColumnViewModel)
        ' Unlike GetDefaultTotalSummary, this check ignores summary type. Any existing summary on
        ' the field, custom or not, prevents a new one from being added, and
        ' GetDefaultTotalSummary then still returns Nothing for a non-custom one.
        If (From s In grid.TotalSummary.Cast(Of Object)
            Select s = DirectCast(s, GridSummaryItem) Where s.FieldName.Equals(col.AliasInterno)).FirstOrDefault Is Nothing Then
            ' The new Custom summary's DisplayFormat is bound to the view model's StringFormat
            ' through DisplayFormatToFormatPatternConverter, so it follows that property instead
            ' of being set once.
            System.Windows.Data.BindingOperations.SetBinding(grid.TotalSummary.Add(DevExpress.Data.SummaryItemType.Custom,
                                                                                   col.AliasInterno),
                                                             GridSummaryItem.DisplayFormatProperty,
                                                             New System.Windows.Data.Binding("StringFormat") With {
                                                                 .Source = col,
                                                                 .Converter = Converters.ConverterHandlerExtension.GetValueConverter(Of Converters.DisplayFormatToFormatPatternConverter)()
                                                             })
        End If
    End Sub

    <Extension>
    <MethodImpl(MethodImplOptions.AggressiveOptimization)>
    Public Iterator Function GetRowViewsFromGroupRowHandle(grid As GridControl, groupHandle As Integer) As IEnumerable(Of DataRowView)
        ' Walks the group depth-first and lazily: nested group rows recurse and data rows are
        ' yielded. For example, a group with subgroups of three and two rows yields five rows in
        ' child order.
        Dim cantidadHijos = grid.GetChildRowCount(groupHandle)
        For i = 0 To cantidadHijos - 1
            Dim childHandle = grid.GetChildRowHandle(groupHandle, i)
            If grid.IsGroupRowHandle(childHandle) Then
                For Each rowFromGroupRowHandle In GetRowViewsFromGroupRowHandle(grid, childHandle)
                    Yield rowFromGroupRowHandle
                Next
            Else
                'Es una row
                Yield grid.GetRow(childHandle)
            End If
        Next
    End Function

End Module

' Translates a DxGrid's appearance, columns, search, filter and summary settings into the options
' object of a DevExtreme DataGrid, returned as a JsonElement. Options are gathered in nested
' dictionaries and lists. Optional column and summary settings are added only when present. The
' grid's data rows are attached last, and the whole tree is serialized in one step.
Imports System.Text.Json

Public Module ExtensionesDeDxGrid

    <Runtime.CompilerServices.Extension>
    Public Function DevExpressChartJson(grid As DxGrid) As JsonElement
        Dim options = New Dictionary(Of String, Object)
        options.Add("showBorders", grid.Appearance.ShowBorders)
        options.Add("showColumnLines", grid.Appearance.ShowColumnLines)
        options.Add("showRowLines", grid.Appearance.ShowRowLines)
        options.Add("rowAlternationEnabled", grid.Appearance.AlternateColumns)
        options.Add("focusedRowEnabled", grid.Appearance.FocusRow)
        ' Each row in grid.Data is identified by its "_Key" member, so rows are expected to carry
        ' that field.
        options.Add("keyExpr", "_Key")
        Dim sorting = options.AddDictionary("sorting")
        ' Sorting turned off wins over the multi-column flag; otherwise sorting is multiple or
        ' single column.
        If Not grid.Appearance.AllowSorting Then
            sorting.Add("mode", "none")
        ElseIf grid.Appearance.MulticolumnSort Then
            sorting.Add("mode", "multiple")
        Else
            sorting.Add("mode", "single")
        End If
        Dim fields = options.AddListOfDictionaries("columns")
        For Each column In grid.Columns
            ' Caption and data field are both the column name, so the header shows the bound
            ' field's name.
            Dim columnOptions = New Dictionary(Of String, Object) From {
                {"caption", column.Name},
                {"dataField", column.Name}
            }
            ' AddIfNotNull leaves out settings that are Nothing, so the widget keeps its own
            ' defaults for them.
            columnOptions.AddIfNotNull("calculateSortValue", column.SortName)
            columnOptions.AddIfNotNull("alignment", column.Alignment)
            columnOptions.AddIfNotNull("format", column.Format.ToDxFormat(column.Currency))
            columnOptions.AddIfNotNull("dataType", column.DataType)
            columnOptions.AddIfNotNull("allowHeaderFiltering", column.AllowHeaderFiltering)
            columnOptions.AddIfNotNull("allowSorting", column.AllowSorting)
            fields.Add(columnOptions)
        Next
        If grid.SearchPanel.Visible Then
            With options.AddDictionary("searchPanel")
                .Add("visible", grid.SearchPanel.Visible)
                .Add("width", grid.SearchPanel.Width)
                .Add("placeholder", grid.SearchPanel.Text)
            End With
        End If
        ' A single column allowing header filtering is enough to switch on the grid-level header
        ' filter.
        If grid.HeaderFilter.Visible Or grid.AnyColumnHasHeaderFiltering Then
            options.AddDictionary("headerFilter").Add("visible", True)
        End If
        If grid.FilterRow.Visible Then
            With options.AddDictionary("filterRow")
                .Add("visible", True)
                .Add("applyFilter", "auto")
            End With
        End If
        If grid.HasSummary Then
            Dim summary = options.AddDictionary("summary")
            Dim items = summary.AddListOfDictionaries("totalItems")
            For Each col In grid.Columns
                If col.HasSummary Then
                    Dim totalItem As New Dictionary(Of String, Object)
                    With totalItem

                        .Add("column", col.Name)
                        .Add("summaryType", col.SummaryType)
                        ' A sum summary with no display format gets "{0}", so the total shows as
                        ' the bare value; other summaries keep their own format or none.
                        If col.HasSumSummary And col.DisplayFormat Is Nothing Then .Add("displayFormat", "{0}") Else .AddIfNotNull("displayFormat", col.DisplayFormat)
                        .AddIfNotNull("alignment", col.Alignment)
                        .AddIfNotNull("valueFormat", col.Format.ToDxFormat(col.Currency))

                        items.Add(totalItem)
                    End With
                End If
            Next
        End If
        ' Data goes in as it is and is serialized together with the options in the single
        ' JsonSerialize call.
        options.Add("dataSource", grid.Data)
        Return options.JsonSerialize.ToJsonElement
    End Function
End Module

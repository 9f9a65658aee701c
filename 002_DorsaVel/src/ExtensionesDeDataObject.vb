' Places one or more tables on a WPF DataObject for the clipboard. Every public overload wraps its
' input as ClipboardHtmlTable instances and passes them to the private SetTables. That method
' counts columns and rows across all tables together. More than one column or row goes to
' SetMultipleColumnsAndRows, which builds text, HTML and image formats according to CopyTypes. A
' single cell is copied as plain text.
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Windows
Imports ValmeZo
Imports Sydadex.Sql

Public Module ExtensionesDeDataObject

    <Extension> Public Sub SetTable(dataObject As DataObject, dataTable As DataTable, copytype As CopyTypes)
        dataObject.SetTables({dataTable}, copytype)
    End Sub

    <Extension> Public Sub SetTable(dataObject As DataObject, cols As IEnumerable(Of DataColumn), rows As IEnumerable(Of DataRow), copyType As CopyTypes)
        Dim table As New ClipboardHtmlTable(cols, rows)
        dataObject.SetTables({table}, copyType)
    End Sub

    <Extension> Public Sub SetTable(dataObject As DataObject, columns As IEnumerable(Of QueryColumn), rows As IEnumerable(Of DataRow), copyType As CopyTypes)
        ' Each query column is keyed by its internal alias and shows its alias as the header. The
        ' foreground stays Nothing when the column has no font properties.
        Dim cols = (From col In columns Select New ClipboardHtmlColumn(col.AliasInterno, col.ActualAlignment) With {.DisplayName = col.Alias, .Forereground = col.FontProperties?.ForegroundColor.ToMediaColor, .StringFormat = col.StringFormat}).ToList
        Dim table As New ClipboardHtmlTable(cols, rows)
        dataObject.SetTables({table}, copyType)
    End Sub

    <Extension> Public Sub SetTables(dataObject As DataObject, dataTables As IEnumerable(Of DataTable), copyType As CopyTypes)
        Dim tables = (From table In dataTables Select New ClipboardHtmlTable(table)).ToList
        dataObject.SetTables(tables, copyType)
    End Sub

    <Extension> Private Sub SetTables(dataObject As DataObject, tables As IEnumerable(Of ClipboardHtmlTable), copyType As CopyTypes)

        Dim listofColumns = From t In tables Select tableColumns = t.Columns
        Dim listOfRows = From t In tables Select tableRows = t.Rows

        Dim columns = listofColumns.SelectMany(Function(lc) lc)
        Dim rows = listOfRows.SelectMany(Function(lr) lr)

        ' Example: one table with one column and two rows gives rows.Count = 2, so it takes the
        ' multi-format path. Only exactly one column and one row reach the single-cell code below.
        If columns.Count > 1 OrElse rows.Count > 1 Then
            SetMultipleColumnsAndRows(dataObject, tables, copyType)
            Exit Sub
        End If

        ' With no columns or no rows nothing is set. A single cell ignores copyType and is copied
        ' as text.
        If columns.IsNotEmpty AndAlso rows.IsNotEmpty Then
            Dim column As ClipboardHtmlColumn = columns.Single
            Dim row As DataRow = rows.Single
            ' Without a display format the value's own ToString is copied; otherwise the display
            ' format is turned into a pattern and applied.
            If column.StringFormat.IsNullOrEmpty Then
                dataObject.SetText(row.Item(column.Name)?.ToString)
            Else
                dataObject.SetText(DisplayFormatToFormatPattern(column.StringFormat).ApplyFormatTo(row.Item(column.Name)))
            End If
        End If

    End Sub

    Private Sub SetMultipleColumnsAndRows(dataObject As DataObject, tables As IEnumerable(Of ClipboardHtmlTable), copyType As CopyTypes)

        ' Image mode skips text and HTML.
        If copyType = CopyTypes.Image Then
            SetImage(dataObject, tables)
            Exit Sub
        End If

        Dim sbHtml As StringBuilder = Nothing
        Dim sbText As StringBuilder = Nothing

        ' A builder left Nothing makes its appends below no-ops through ?.
        If copyType = CopyTypes.All Or copyType = CopyTypes.Html Then
            sbHtml = New StringBuilder
        End If

        If copyType = CopyTypes.All Or copyType = CopyTypes.Text Then
            sbText = New StringBuilder
        End If

        For Each table In tables
            sbHtml?.AppendLine(table.HtmlCode)
            sbText?.AppendLine(table.TabularCode)
        Next

        If Not sbText Is Nothing Then dataObject.SetText(sbText.ToString)

        If Not sbHtml Is Nothing Then
            Dim style = $"<style>{ClipboardHtmlTable.Style}</style>"
            Dim html = sbHtml.ToString.ToHtmlClipboardFormat(style)
            dataObject.SetText(html, TextDataFormat.Html)
        End If

        ' All also adds the image alongside text and HTML.
        If copyType = CopyTypes.All Then SetImage(dataObject, tables)

    End Sub

    Private Sub SetImage(dataObject As DataObject, tables As IEnumerable(Of ClipboardHtmlTable))
        ' Only the first table's image is used; when it is Nothing no image format is set.
        Dim tableImage As Image = tables.First.Image
        If Not tableImage Is Nothing Then
            dataObject.SetImage(tableImage.ToBitmapImage)
        End If
    End Sub

End Module

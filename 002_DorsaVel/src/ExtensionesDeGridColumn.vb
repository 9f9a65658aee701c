' Sets up and reads how grid columns present their data. DarFormato builds text edit settings from
' the column's field type and the table's contents. FormatValue turns a cell value into display
' text. OnColumnLoaded applies a column view model's visible index and conditional formatting only
' once. ColumnViewModel is the shared lookup of that view model from the column's DataContext.
Imports ValmeZo
Imports Crono.Sql
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.TreeList
Imports System.Globalization
Imports System.Runtime.CompilerServices

Public Module ExtensionesDeGridColumn

    <Extension>
    Public Sub DarFormato(column As ColumnBase, dt As DataTable)
        ' The column's settings are always replaced by this object, even when no branch below adds
        ' a mask or format.
        Dim edit As New TextEditSettings
        If column.FieldType Is GetType(Date) AndAlso dt.Rows.Count > 0 Then
            If DirectCast(column, GridColumnBase) IsNot Nothing Then
                'Consulto si hay conteniso en las fechas para decidir a mostrar la hora
                Dim dataCol = dt.Columns(column.FieldName)
                ' Values that are not dates, such as DBNull, are skipped. Parallel ordering does
                ' not matter because the result is only asked for Any.
                Dim fechas = From row In dt.Rows.AsParallel.Cast(Of Object)
                             Select row, colValue = row(dataCol)
                             Where TypeOf colValue Is Date
                             Select CDate(colValue)
                Dim mask As String = String.Empty
                ' A single value with a time part, as judged by IsDateWithTime, switches the whole
                ' column to date plus long time. For example, one 14:30 entry among midnight dates
                ' makes every row show a time.
                If fechas.Any(Function(d) d.IsDateWithTime) Then
                    mask = $"{DateTimeFormatInfo.CurrentInfo.ShortDatePattern} {DateTimeFormatInfo.CurrentInfo.LongTimePattern}"
                Else
                    mask = DateTimeFormatInfo.CurrentInfo.ShortDatePattern
                End If

                With edit
                    .Mask = mask
                    .MaskType = DevExpress.Xpf.Editors.MaskType.DateTime
                    .MaskUseAsDisplayFormat = True
                End With
            End If
        ElseIf column.FieldType.IsNumericType Then
            With edit
                ' Shows group separators and up to six decimals with no trailing zeros, in the
                ' current culture's separators; for example 1234.5 shows as 1,234.5 and 2 shows as
                ' 2.
                .DisplayFormat = "{0:#,0.######}"
            End With
        End If
        column.EditSettings = edit
    End Sub

    <Extension>
    Public Function FormatValue(column As ColumnBase, value As Object) As String
        If value Is DBNull.Value Then
            Return ValmeZo.Language.Literals.NullValueLowerCase
        End If

        ' When the column has no edit settings, the null-conditional yields Nothing and the
        ' condition counts as false, so the value falls through to the text preview.
        If Not column.ActualEditSettings?.DisplayFormat.IsNullOrEmpty Then
            Return column.ActualEditSettings.DisplayFormat.ApplyFormatTo(value)
        Else
            Dim text = value.ToString
            Dim lines = (From line In text.Lineas()
                         Where Not line.IsNullOrEmpty).ToList
            ' If every line is empty, the list is empty and firstLine falls back to the empty
            ' string element.
            Dim firstLine = {lines.FirstOrDefault, String.Empty}.FirstNotNull

            Dim max = Math.Min(15, firstLine.Length)
            Dim textoPreString = firstLine.Substring(0, max)
            ' The ellipsis is added when there is more than one non-empty line or the full text
            ' passes 15 characters. For example, 'Hello world, long text' gives 'Hello world,
            ' lo...' and 'abc' gives 'abc', both wrapped in single quotes.
            If lines.Count > 1 OrElse text.Length > 15 Then
                Return $"'{textoPreString}...'"
            Else
                Return $"'{textoPreString}'"
            End If
        End If
    End Function

    <Extension>
    Public Function ColumnViewModel(column As ColumnBase) As Wpf.Reports.QueryColumnViewModel
        Return TryCast(column.DataContext, Wpf.Reports.QueryColumnViewModel)
    End Function

    <Extension>
    Public Sub OnColumnLoaded(column As ColumnBase, ByRef isAlreadyLoaded As Boolean)
        ' The caller owns the flag, so repeated loads do nothing after the first successful run.
        ' If the DataContext is not a QueryColumnViewModel, the flag stays false and a later call
        ' tries again.
        If isAlreadyLoaded Then Exit Sub

        If TypeOf column.DataContext Is Wpf.Reports.QueryColumnViewModel Then
            Dim col = column.ColumnViewModel

            If col.VisibleIndexCalculated <> column.VisibleIndex Then
                column.VisibleIndex = col.VisibleIndexCalculated
            End If
            column.View.DeserializeFormatConditions(col.ConditionalFormatting, column)

            isAlreadyLoaded = True
        End If
    End Sub

End Module

' List helpers: add-once and reorder operations on List(Of T), a null check over any sequence, and
' rendering rows of dictionaries as a pipe-delimited Markdown table.
Imports Sydadex.Sql
Imports System.Runtime.CompilerServices
Imports System.Text

Public Module ExtensionesDeList

    <Extension()>
    Public Sub AddOrMoveAfter(Of TSource)(list As List(Of TSource), ByVal newItem As TSource, ByVal itemBefore As TSource)
        ' An absent item is appended at the end, whatever itemBefore is.
        If Not list.Contains(newItem) Then
            list.Add(newItem)
        Else
            If itemBefore IsNot Nothing Then

                Dim itemIndex = list.IndexOf(newItem)
                Dim beforeIndex = list.IndexOf(itemBefore)

                ' Only an item sitting before itemBefore moves. Removing it shifts itemBefore down
                ' one, so inserting at the old beforeIndex places it just after itemBefore: for
                ' [A,B,C] with A after C, indexes 0 and 2 give [B,C] and then [B,C,A]. If
                ' itemBefore is missing, IndexOf returns -1 and nothing moves.
                If itemIndex < beforeIndex Then
                    list.Remove(newItem)
                    list.Insert(beforeIndex, newItem)
                End If

            End If

        End If

    End Sub

    <Extension()>
    Public Sub AddIfNotExists(Of TSource)(list As List(Of TSource), ByVal newItem As TSource)
        If Not list.Contains(newItem) Then
            list.Add(newItem)
        End If
    End Sub

    <Extension>
    Public Function ContainsNull(Of T)(list As IEnumerable(Of T)) As Boolean
        Return list.Any(Function(a) a Is Nothing)
    End Function

    <Extension()> Public Function MarkdownTable(items As List(Of Dictionary(Of String, Object))) As String
        Dim table As New List(Of List(Of String))
        ' Columns come from the first item's keys, minus "_Key", so the list must not be empty;
        ' later items must hold every such key, because the dictionary indexer throws on a missing
        ' one.
        Dim columns As List(Of String) = items.First.AllKeys.Except({"_Key"}).ToList
        table.Add(columns)
        For Each item In items
            ' Null values become strings through ?.ToString and EmptyIfNull, in column order.
            table.Add(columns.Select(Function(column) New With {column, .value = item(column)?.ToString}).Select(Function(a) a.value.EmptyIfNull).ToList)
        Next
        ' Each width is the longest cell in that column, header included, plus one: a "Name"
        ' column holding "Bobby" gets 6.
        Dim maxLength As List(Of Integer) = Range(columns.Count, 0).Select(Function(index) table.Select(Function(row) row(index).Length).Max + 1).ToList

        Dim sb As New StringBuilder

        sb.AppendLine(table.First.JoinTableValues(maxLength))
        ' The separator row is a run of dashes exactly as wide as each padded column.
        sb.AppendLine(maxLength.Select(Function(c) New String("-"c, c)).JoinTableValues())
        For Each row In table.Skip(1)
            sb.AppendLine(row.JoinTableValues(maxLength))
        Next

        Return sb.ToString
    End Function

    <Extension()>
    Private Function JoinTableValues(items As IEnumerable(Of String), Optional lengths As List(Of Integer) = Nothing) As String
        If lengths IsNot Nothing Then
            ' Pads each cell with spaces up to its column width; cells and widths are matched by
            ' index.
            items = Range(lengths.Count, 0).
                Select(Function(i) New With {i, .value = items.ElementAt(i)}).
                Select(Function(a) a.value + New String(" "c, lengths(a.i) - a.value.Length)).ToList
        End If
        Return $"|{items.Join("|")}|"
    End Function

End Module

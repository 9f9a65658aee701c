' This multi-value converter takes a Gantt task row and its GanttView. It reaches the owning
' EtlReportGanttControl through the view's parent and that parent's TemplatedParent. It then
' returns the task's value in the configured error column, or Nothing.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Sydadex.Sql

Namespace View

Public Class GanttDataToErrorConverter
    Implements IMultiValueConverter

    Private Shared Usos As Integer = 0

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        Usos += 1
        ' Expects exactly two values, in the order row then view; any other shape yields Nothing.
        If values.Length = 2 AndAlso TypeOf values.First() Is DataRowView AndAlso TypeOf values.Last() Is DevExpress.Xpf.Gantt.GanttView Then
            Dim tarea As DataRowView = values.First()
            Dim view As DevExpress.Xpf.Gantt.GanttView = values.Last()
            Dim template As FrameworkElement = view.Parent
            If TypeOf template?.TemplatedParent Is EtlReportGanttControl Then
                Dim control As EtlReportGanttControl = template.TemplatedParent
                ' The null-conditional treats a missing options object like an unset error column.
                If control.GanttOptions()?.ErrorColumn.IsNotNullOrEmpty Then
                    ' A DBNull cell becomes Nothing rather than DBNull.Value.
                    Return If(tarea.Row.IsNull(control.GanttOptions().ErrorColumn), Nothing, tarea(control.GanttOptions().ErrorColumn))
                End If
            End If
        End If
        Return Nothing
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

End Class

End Namespace

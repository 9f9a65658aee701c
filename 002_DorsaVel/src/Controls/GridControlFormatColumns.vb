' Sizes each automatically generated column to fit its header and the widest displayed text among
' the first rows, applies formatting and sets a tooltip with the column's name and SQL type. It
' assumes ItemsSource is a DataTable and View is a TableView.
Imports System.Data
Imports ValmeZo
Imports DevExpress.Xpf.Grid
Namespace Controls
Public Class GridControlFormatColumns
    Inherits GridControl

    Private Sub OnAutoGeneratingColumn(sender As Object, e As AutoGeneratingColumnEventArgs) Handles MyBase.AutoGeneratingColumn
        Dim gc As GridControl = sender
        Dim dt As DataTable = gc.ItemsSource
        Dim dc As DataColumn = dt.Columns(e.Column.FieldName)
        e.Column.DarFormato(dt)
        Dim ancho As Double = gc.GetTextWidth(e.Column.HeaderCaption)
        Dim maxrowcount As Integer = CType(gc.View, TableView).BestFitMaxRowCount
        ' With maxrowcount 10000 and 50000 rows, indices 0 to 10000 are measured; with fewer rows,
        ' every row is measured. Once a text wider than 200 is found, the loop stops.
        For i = 0 To IIf(dt.Rows.Count > maxrowcount AndAlso maxrowcount >= 0, maxrowcount, dt.Rows.Count - 1)
            Dim texto As String = gc.GetCellDisplayText(i, e.Column)
            If Not String.IsNullOrEmpty(texto) Then
                Dim anchotexto As Double = gc.GetTextWidth(texto)
                If anchotexto > ancho Then
                    ancho = anchotexto
                    If anchotexto > 200 Then Exit For
                End If
            End If
        Next
        ' Ten units of padding are added beyond the widest text measured.
        e.Column.Width = ancho + 10
        e.Column.HeaderToolTip = dc.NameAndSqlType()
    End Sub
End Class
End Namespace

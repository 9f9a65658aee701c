' Supplies the hyperlink text for a DevExpress grid cell by reading a field from that cell's data
' row. The column's `ColumnaViewModel` decides which field is read. `Convert` wraps the lookup, so
' any failure there gives no link.
Imports System.Data
Imports System.Globalization
Imports System.Windows.Data

Imports DorsaVel.Reports

Namespace Converters
    Public Class CellDataFindHyperlinkConverter
        Implements IMultiValueConverter

        Public Shared Function HyperlinkFromCellData(cellData As DevExpress.Xpf.Grid.GridCellData, row As DataRowView) As Object
            ' The cast requires the column to be a `CronoGridColumn`. Any other column type
            ' throws, which `Convert` turns into `Nothing`.
            Dim colVM = DirectCast(cellData.Column, CronoGridColumn).ColumnaViewModel

            If colVM IsNot Nothing And row IsNot Nothing Then
                Dim fieldValue As Object = Nothing
                ' A dedicated hyperlink column is read when one is defined. Otherwise the cell's
                ' own `AliasInterno` field supplies the link text.
                If colVM.HasHyperlinkFieldDefined Then
                    fieldValue = row(colVM.HyperlinkColumnAlias)
                Else
                    fieldValue = row(colVM.AliasInterno)
                End If

                ' Database nulls mean no link. Any other value is returned as its string form.
                If fieldValue Is DBNull.Value Then Return Nothing

                Return If(fieldValue Is Nothing, Nothing, fieldValue.ToString)
            End If

            Return Nothing
        End Function

        Public Function Convert(value() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            Try
                ' Expects the cell data as the first binding and the row view as the last,
                ' whatever the number of bindings in between.
                Return HyperlinkFromCellData(
                    DirectCast(value.First, DevExpress.Xpf.Grid.GridCellData),
                    DirectCast(value.Last, DataRowView))

            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace

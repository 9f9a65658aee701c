' Picks a cell background for a `DataGrid`. It returns gray when the row's field for that column
' is null, and the system `AppWorkspace` brush in every other case.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media

Namespace Converters

    Public Class ColorCeldaConverter
        Implements IMultiValueConverter
        Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
            ' Only a `DataRow` in the second binding is checked. Any other row object gets the
            ' default brush.
            If TypeOf values(1) Is DataRow Then
                Dim cell As DataGridCell = values(0)
                Dim row As DataRow = values(1)
                ' The column's `SortMemberPath` is used as the `DataRow` column name.
                Dim prop As String = cell.Column.SortMemberPath
                If row.IsNull(prop) Then
                    Return New SolidColorBrush(System.Windows.Media.Colors.Gray)
                End If
            End If
            Return SystemColors.AppWorkspaceBrush
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Throw New NotImplementedException
        End Function

    End Class
End Namespace

' Multi-binding converter that looks up an element of a bound collection by a bound index. It
' falls back to an optional third binding when the lookup gives nothing or fails.
Imports System.Windows.Data

Namespace Converters
    Public Class ArrayIndexToValueConverter
        Implements IMultiValueConverter

        ''' <summary>
        ''' 0 is the collection
        ''' 1 is the index to use on that collection
        ''' 2 is the optional value to use in case 1 is null or invalid releative to 0
        ''' </summary>
        Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
            ' Only two or three bindings are accepted. Any other count, or a missing array, yields
            ' `Nothing`.
            If (values Is Nothing OrElse values.Length < 2 OrElse values.Length > 3) Then
                Return Nothing
            End If

            Dim collection = values(0)
            Dim index = values(1)
            Dim defaultValue As Object = Nothing

            If (values.Length = 3) Then
                defaultValue = values(2)
            End If


            Try
                ' Late-bound index access. A null collection, an index out of range or a
                ' non-indexable object throws, which the catch turns into the default value.
                ' Example: a three-item list with index 5 returns the default.
                Dim value = collection(index)
                If (value Is Nothing) Then
                    Return defaultValue
                Else
                    Return value
                End If

            Catch ex As Exception
                Return defaultValue
            End Try
        End Function

        Public Function ConvertBack(
            ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
            Throw New NotImplementedException
        End Function
    End Class
End Namespace

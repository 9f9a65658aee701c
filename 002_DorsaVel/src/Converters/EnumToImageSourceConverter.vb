' Picks one of an enum value's Image16, Image24 or Image32 images by the size given as the
' converter parameter. It returns null when the value is not an enum or the lookup throws.
Imports System.Windows.Data

Namespace Converters
    Public Class EnumToImageSourceConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Try
                With DirectCast(value, [Enum])
                    ' The comparison is late-bound, so the number 16 and the text 16 both select
                    ' Image16. A missing parameter matches neither test and falls through to
                    ' Image32.
                    If parameter = 16 Then Return .Image16
                    If parameter = 24 Then Return .Image24

                    Return .Image32
                End With
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace

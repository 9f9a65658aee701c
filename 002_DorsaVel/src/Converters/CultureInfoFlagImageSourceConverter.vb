' Maps a CultureInfo to a flag image loaded through Recursos.BitmapImage. Anything else yields
' null, and converting back throws.
Imports System.Globalization
Imports System.Windows.Data
Imports ValmeZo

Namespace Converters
    Public Class CultureInfoFlagImageSourceConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim info = TryCast(value, CultureInfo)
            If info IsNot Nothing Then
                ' The file name comes from the name of info.NeutralCultureInfo; if that name is
                ' en, the path becomes /Resources/img/flags/localization_en.png.
                Return Recursos.BitmapImage($"/Resources/img/flags/localization_{info.NeutralCultureInfo.Name}.png")
            Else
                Return Nothing
            End If
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace

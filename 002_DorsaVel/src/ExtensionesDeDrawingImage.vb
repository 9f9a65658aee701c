Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Windows.Media.Imaging

''' <summary>
''' System.Drawing images shown in WPF.
''' </summary>
Public Module ExtensionesDeDrawingImage

    ''' <summary>
    ''' The image as a frozen WPF BitmapImage (through PNG, keeping transparency); Nothing for Nothing.
    ''' </summary>
    <Extension>
    Public Function ToBitmapImage(img As System.Drawing.Image) As BitmapImage
        If img Is Nothing Then Return Nothing
        Using ms As New MemoryStream
            img.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
            ms.Position = 0
            Dim result As New BitmapImage
            result.BeginInit()
            result.CacheOption = BitmapCacheOption.OnLoad
            result.StreamSource = ms
            result.EndInit()
            result.Freeze()
            Return result
        End Using
    End Function

End Module

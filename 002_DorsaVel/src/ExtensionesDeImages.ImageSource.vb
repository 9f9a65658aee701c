Imports System.Runtime.CompilerServices
Imports System.Windows.Media
Imports ValmeZo

Partial Public Module ExtensionesDeImages

    ''' <summary>
    ''' The icon as an image source (the bitmap of ToBitmapImage).
    ''' </summary>
    <Extension()>
    Public Function ToImageSource(img As Images16) As ImageSource
        Return img.ToBitmapImage()
    End Function

End Module

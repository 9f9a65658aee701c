' Converts image bytes to a bitmap, passing Nothing through when the image or its data is missing.
Imports System.Windows.Media.Imaging
Imports ValmeZo
Imports System.Runtime.CompilerServices

Public Module ExtensionesDeImageBytes
    <Extension()> Public Function ToImageSource(img As IImageBytes) As BitmapImage
        Return img?.Data?.ToImageSource
    End Function
End Module

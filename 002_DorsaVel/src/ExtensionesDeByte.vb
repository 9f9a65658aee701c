Imports System.IO
Imports System.Windows.Media.Imaging

Public Module ExtensionesDeByte

   ''' <summary>
   ''' Convierte un flujo de bytes en una imagen
   ''' </summary>
   <Runtime.CompilerServices.Extension()>
   Public Function ToImageSource(bytes As Byte()) As BitmapImage
      Dim imgSrc As New BitmapImage
      imgSrc.BeginInit()
      imgSrc.StreamSource = New MemoryStream(bytes)
      imgSrc.EndInit()
      ' Freeze makes the image immutable, so it can be shared across threads.
      imgSrc.Freeze()
      Return imgSrc
   End Function

End Module

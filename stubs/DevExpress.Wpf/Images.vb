' Stand-in for DevExpress.Images (DevExpress image gallery): image lookup by path; the vendor's images are not shipped, so a missing image is a blank (transparent) placeholder of the size its file name gives.
Imports System.IO
Imports System.Windows.Media.Imaging

Namespace DevExpress.Images
  Public Enum ImageType
    Colored
    GrayScaled
  End Enum

  Public Class ImageResourceCache
    Public Shared ReadOnly Property [Default] As New ImageResourceCache
    Private ReadOnly Cache As New Dictionary(Of String, Byte())(StringComparer.OrdinalIgnoreCase)

    ''' <summary>The image at a path such as "images/actions/add_16x16.png": an embedded resource of this assembly when there is one, else a blank PNG.</summary>
    Public Function GetResource(path As String) As Stream
      Dim data As Byte() = Nothing
      SyncLock Cache
        If Not Cache.TryGetValue(path, data) Then
          data = ReadEmbedded(path)
          If data Is Nothing Then data = BlankPng(SizeFromName(path))
          Cache(path) = data
        End If
      End SyncLock
      Return New MemoryStream(data, False)
    End Function

    Private Shared Function ReadEmbedded(path As String) As Byte()
      Dim asm = GetType(ImageResourceCache).Assembly
      Dim wanted = path.Replace("/"c, "."c)
      Dim name = asm.GetManifestResourceNames().FirstOrDefault(Function(n) n.EndsWith(wanted, StringComparison.OrdinalIgnoreCase))
      If name Is Nothing Then Return Nothing
      Using s = asm.GetManifestResourceStream(name), ms As New MemoryStream()
        s.CopyTo(ms)
        Return ms.ToArray()
      End Using
    End Function

    ''' <summary>The size in a name like "save_32x32.png" (16 when none).</summary>
    Private Shared Function SizeFromName(path As String) As Integer
      Dim m = Text.RegularExpressions.Regex.Match(path, "_(\d+)x\d+\.", Text.RegularExpressions.RegexOptions.IgnoreCase)
      Return If(m.Success, Integer.Parse(m.Groups(1).Value), 16)
    End Function

    Private Shared Function BlankPng(size As Integer) As Byte()
      Dim stride = size * 4
      Dim bmp = BitmapSource.Create(size, size, 96, 96, PixelFormats.Bgra32, Nothing, New Byte(stride * size - 1) {}, stride)
      Dim enc As New PngBitmapEncoder()
      enc.Frames.Add(BitmapFrame.Create(bmp))
      Using ms As New MemoryStream()
        enc.Save(ms)
        Return ms.ToArray()
      End Using
    End Function
  End Class
End Namespace

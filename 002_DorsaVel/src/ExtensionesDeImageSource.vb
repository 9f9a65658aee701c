' Converts WPF bitmaps to encoded bytes or files, choosing the encoder from a file extension, and
' turns image sources into System.Drawing bitmaps through an in-memory PNG. It also composes
' overlay images: a text badge or a second image drawn in the bottom-right corner. Overlay sizes
' are given for a 32-wide icon and scaled to the actual width by CalculateRelativeSize. Both
' overlay methods return the input unchanged when an argument is missing, and otherwise a new
' DrawingImage.
Option Strict On
Option Explicit On
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports ValmeZo
Imports Sydadex.Sql

Public Module ExtensionesDeImageSource

    ''' <summary>
    ''' Any extension not listed falls to Case Else and throws NotImplementedException, so
    ''' ToByteArray and SaveInto fail for such extensions.
    ''' </summary>
    Private Function Encoder(ext As Common.FileExtensions) As BitmapEncoder
        Select Case ext
            Case Common.FileExtensions.bmp
                Return New BmpBitmapEncoder
            Case Common.FileExtensions.jpeg
                Return New JpegBitmapEncoder
            Case Common.FileExtensions.png, Common.FileExtensions.Empty
                ' Without an extension the image is encoded as PNG, which loses nothing.
                Return New PngBitmapEncoder
            Case Common.FileExtensions.tiff
                Return New TiffBitmapEncoder
            Case Else
                Throw New NotImplementedException
        End Select
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToByteArray(img As BitmapSource, ext As Common.FileExtensions) As Byte()
        ' The image is encoded as a single frame; the stream's bytes are copied to an array before
        ' the stream is disposed.
        Dim imageEncoder As BitmapEncoder = Encoder(ext)
        imageEncoder.Frames.Add(BitmapFrame.Create(img))
        Using ms As New IO.MemoryStream
            imageEncoder.Save(ms)
            Return ms.ToArray
        End Using
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToImageBytes(img As BitmapImage) As Common.IImageBytes
        ' Always encodes as PNG, whatever format the BitmapImage was loaded from.
        Return New Common.ImageBytes(img.ToByteArray(Common.FileExtensions.png))
    End Function

    <Runtime.CompilerServices.Extension>
    Public Sub SaveInto(img As BitmapSource, file As IO.FileInfo)
        ' The bytes are produced before WriteBytes runs, so an unsupported extension throws before
        ' anything is written to the file.
        Call file.WriteBytes(img.ToByteArray(file.FileExtension))
    End Sub

    <Runtime.CompilerServices.Extension>
    Public Function ToBitmap(img As ImageSource) As System.Drawing.Bitmap
        Using ms As New IO.MemoryStream
            Dim pngEncoder As New PngBitmapEncoder
            ' DirectCast throws InvalidCastException when img is not a BitmapSource, for example a
            ' DrawingImage returned by AddAnotation or AddImageAtCorner.
            pngEncoder.Frames.Add(BitmapFrame.Create(DirectCast(img, BitmapSource)))
            pngEncoder.Save(ms)
            ms.Flush()
            ' Rewinds the stream so FromStream reads the PNG from its first byte.
            ms.Position = 0
            Using fromStream As System.Drawing.Image = System.Drawing.Image.FromStream(ms)
                ' The Bitmap constructor copies the pixels, so the returned bitmap stays usable
                ' after the stream-backed Image and the stream are disposed.
                Return New System.Drawing.Bitmap(fromStream)
            End Using
        End Using
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function AddAnotation(img As ImageSource, text As String) As ImageSource
        ' A null image, empty text or the exact text "0" skips the badge, so a zero count shows
        ' nothing.
        If img IsNot Nothing AndAlso Not text.IsNullOrEmpty AndAlso text <> "0" Then
            Dim drawingVisual As New DrawingVisual
            Dim imageWidth = img.Width
            Using drawingContext As DrawingContext = drawingVisual.RenderOpen
                ' All sizes below are given for a 32-wide image; at width 16 the badge height 11
                ' becomes 8.25, padding 2 becomes 1.5 and font size 8 becomes 6.
                Dim imageBaseWidthForCalc As Double = 32

                Dim width As Double = 11
                Dim padding As Double = 2
                Dim rectangleHeight As Double = 5
                Dim fontSize As Double = 8

                width = CalculateRelativeSize(imageWidth, imageBaseWidthForCalc, width)
                padding = CalculateRelativeSize(imageWidth, imageBaseWidthForCalc, padding)
                rectangleHeight = CalculateRelativeSize(imageWidth, imageBaseWidthForCalc, rectangleHeight)
                fontSize = CalculateRelativeSize(imageWidth, imageBaseWidthForCalc, fontSize)

                ' The base image is drawn at the origin into a square whose side is the image
                ' width.
                drawingContext.DrawImage(img, New Rect(New Size(imageWidth, imageWidth)))
                Dim formattedText As New FormattedText(text,
                                                       Globalization.CultureInfo.InvariantCulture,
                                                       FlowDirection.LeftToRight,
                                                       New Typeface("Segoe UI"),
                                                       fontSize,
                                                       Brushes.White,
                                                       SydadexApplication.PixelsPerDip)
                Dim pen As New Pen(Brushes.Black, 1)
                ' The badge is as wide as the text plus padding on both sides and is anchored to
                ' the right edge, so longer text extends it leftwards.
                Dim itemWidth = formattedText.Width + (2 * padding)
                Dim rectSize As New Size(itemWidth, width)
                ' The variable width serves as the badge height: its top sits that distance above
                ' the image's bottom.
                Dim rectLocationY = img.Height - width

                Dim rectLocation As New Point(imageWidth - itemWidth, rectLocationY)
                drawingContext.DrawRoundedRectangle(Brushes.IndianRed, pen, New Rect(rectLocation, rectSize), 2, 2)

                ' The text starts one padding inside the badge's left edge and at the badge's top.
                Dim textLocationX = imageWidth - itemWidth + padding
                Dim textLocation As New Point(textLocationX, rectLocationY)
                drawingContext.DrawText(formattedText, textLocation)
            End Using
            ' The recorded drawing is wrapped in a new DrawingImage; the source image object is
            ' left as it was.
            Return New DrawingImage(drawingVisual.Drawing)
        Else
            Return img
        End If
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function AddImageAtCorner(img As ImageSource, img2 As ImageSource) As ImageSource
        ' If either image is null, the first image is returned unchanged.
        If img IsNot Nothing AndAlso img2 IsNot Nothing Then
            Dim drawingVisual As New DrawingVisual
            Dim imageWidth = img.Width
            Using drawingContext As DrawingContext = drawingVisual.RenderOpen
                Dim imageBaseWidthForCalc As Double = 32
                Dim imgBaseSize As Double = 14
                ' The overlay is 14 wide at width 32; at width 64 the factor is 0.5, so 14 / 32 *
                ' 64 * 0.5 = 14.
                Dim imgItemSize = CalculateRelativeSize(imageWidth, imageBaseWidthForCalc, imgBaseSize)

                drawingContext.DrawImage(img, New Rect(New Size(imageWidth, imageWidth)))
                Dim imgSize As New Size(imgItemSize, imgItemSize)
                Dim rectLocationY = img.Height - imgItemSize
                ' The overlay square is placed flush with the right and bottom edges.
                Dim rectLocation As New Point(imageWidth - imgItemSize, rectLocationY)
                drawingContext.DrawImage(img2, New Rect(rectLocation, imgSize))
            End Using
            Return New DrawingImage(drawingVisual.Drawing)
        Else
            Return img
        End If
    End Function

    ''' <summary>
    ''' Scales a size designed for a 32-wide image. For width 16: factor 2 - 0.5 = 1.5, and 11 / 32
    ''' * 16 * 1.5 = 8.25. For width 48: factor 0.5, and 11 / 32 * 48 * 0.5 = 8.25. From width 48 on
    ''' the factor stays 0.5, so sizes keep growing with the image instead of reaching 0 at 64.
    ''' </summary>
    Private Function CalculateRelativeSize(imageWidth As Double, imageBaseWidthForCalc As Double, relativeNumber As Double) As Double
        If imageWidth <> imageBaseWidthForCalc Then
            ' Another case: width 24 gives factor 2 - 0.75 = 1.25, so 11 / 32 * 24 * 1.25 =
            ' 10.3125.
            Dim diff = Math.Max(Math.Round(2 - (imageWidth / imageBaseWidthForCalc), 2), 0.5)
            Return (((relativeNumber / imageBaseWidthForCalc) * imageWidth)) * diff
        Else
            ' At exactly the base width the factor would be 1, so returning the number unchanged
            ' matches the formula.
            Return relativeNumber
        End If
    End Function

End Module

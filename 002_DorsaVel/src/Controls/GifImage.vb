Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports ValmeZo

Namespace Controls
''' <summary>
''' An Image that plays an animated GIF: GifSource is shown as it is and, when it has several
''' frames, they are cycled with their own delays (started at once when AutoStart is set).
''' </summary>
Public Class GifImage
    Inherits Image

    ''' <summary>
    ''' Every change reloads the frames, whether or not AutoStart is set.
    ''' </summary>
    Public Shared ReadOnly GifSourceProperty As DependencyProperty = DependencyProperty.Register(NameOf(GifSource), GetType(ImageSource), GetType(GifImage), New FrameworkPropertyMetadata(Nothing, AddressOf OnGifSourceChanged))

    ''' <summary>
    ''' Only a change to True starts playing; setting it back to False does not stop a running
    ''' animation.
    ''' </summary>
    Public Shared ReadOnly AutoStartProperty As DependencyProperty = DependencyProperty.Register(NameOf(AutoStart), GetType(Boolean), GetType(GifImage), New FrameworkPropertyMetadata(False, AddressOf OnAutoStartChanged))

    ''' <summary>
    ''' Stays Nothing unless the current GifSource decoded into two or more frames.
    ''' </summary>
    Private Animation As ObjectAnimationUsingKeyFrames

    Public Property GifSource As ImageSource
        Get
            Return GetValue(GifSourceProperty)
        End Get
        Set(value As ImageSource)
            SetValue(GifSourceProperty, value)
        End Set
    End Property

    Public Property AutoStart As Boolean
        Get
            Return GetValue(AutoStartProperty)
        End Get
        Set(value As Boolean)
            SetValue(AutoStartProperty, value)
        End Set
    End Property

    Private Shared Sub OnGifSourceChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, GifImage).LoadFrames()
    End Sub

    Private Shared Sub OnAutoStartChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        If CBool(e.NewValue) Then DirectCast(d, GifImage).StartAnimation()
    End Sub

    Public Sub StartAnimation()
        ' The animation drives the inherited Source property; without frames nothing happens.
        If Animation IsNot Nothing Then BeginAnimation(SourceProperty, Animation)
    End Sub

    Public Sub StopAnimation()
        ' Removing the animation lets Source show its own value again.
        BeginAnimation(SourceProperty, Nothing)
    End Sub

    Private Sub LoadFrames()
        ' The old animation must go before Source is replaced, or it would keep overriding the new
        ' image.
        StopAnimation()
        Animation = Nothing
        ' The source is shown as a still first; it stays that way when it has one frame or cannot
        ' be read.
        Source = GifSource
        Dim frames = ReadFrames(GifSource)
        If frames.Count > 1 Then
            Animation = New ObjectAnimationUsingKeyFrames With {.RepeatBehavior = RepeatBehavior.Forever}
            ' Key times add up the delays: frames of 100, 200 and 100 ms start at 0, 100 and 300
            ' ms, and Duration becomes 400 ms before the cycle repeats.
            Dim time = TimeSpan.Zero
            For Each frame In frames
                Animation.KeyFrames.Add(New DiscreteObjectKeyFrame(frame.Image, KeyTime.FromTimeSpan(time)))
                time += frame.Delay
            Next
            Animation.Duration = time
            ' Without AutoStart the animation is built but waits for StartAnimation.
            If AutoStart Then StartAnimation()
        End If
    End Sub

    ''' <summary>
    ''' The frames of a GIF with their delays; empty when the source is no readable bitmap.
    ''' </summary>
    Private Shared Function ReadFrames(source As ImageSource) As List(Of (Image As BitmapSource, Delay As TimeSpan))
        Dim result As New List(Of (Image As BitmapSource, Delay As TimeSpan))
        Dim bitmap = TryCast(source, BitmapImage)
        ' Only a BitmapImage exposes the stream or URI to decode again; any other ImageSource
        ' gives no frames.
        If bitmap Is Nothing Then Return result
        Try
            Dim decoder As BitmapDecoder
            If bitmap.StreamSource IsNot Nothing AndAlso bitmap.StreamSource.CanSeek Then
                ' The stream may already have been read when the BitmapImage loaded; rewinding
                ' lets the decoder read it from the start.
                bitmap.StreamSource.Position = 0
                decoder = BitmapDecoder.Create(bitmap.StreamSource, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.OnLoad)
            ElseIf bitmap.UriSource IsNot Nothing AndAlso bitmap.UriSource.IsAbsoluteUri Then
                ' A relative URI is not decoded and gives no frames.
                decoder = BitmapDecoder.Create(bitmap.UriSource, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.OnLoad)
            Else
                Return result
            End If
            For Each frame In decoder.Frames
                ' GIF delays are in hundredths of a second; a missing or zero delay plays at 10 fps.
                Dim hundredths As Integer = 10
                Dim metadata = TryCast(frame.Metadata, BitmapMetadata)
                If metadata IsNot Nothing AndAlso metadata.ContainsQuery("/grctlext/Delay") Then
                    ' A value of 5 means 50 ms; negative values also fall back to 10 (100 ms).
                    hundredths = CInt(metadata.GetQuery("/grctlext/Delay"))
                    If hundredths <= 0 Then hundredths = 10
                End If
                ' Frozen so the frame can be held as a key frame value of the animation.
                frame.Freeze()
                ' Hundredths times 10 gives milliseconds: 7 becomes 70 ms.
                result.Add((frame, TimeSpan.FromMilliseconds(hundredths * 10)))
            Next
        Catch ex As Exception
            ' A source that cannot be decoded is shown still.
            ex.ExcepcionSilenciosa
            ' Frames decoded before the failure are dropped, so the caller sees an empty list and
            ' shows the source still.
            result.Clear()
        End Try
        Return result
    End Function

End Class
End Namespace

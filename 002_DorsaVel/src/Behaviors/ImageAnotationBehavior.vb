' Produces a derived image by drawing an annotation onto a source image. ImageSource and Anotation
' are the inputs. ImageWithAnotation is the output, whose setter is private so callers only read
' it. A change to either input regenerates the output from the current values of both, so they may
' be set in any order.
Imports System.Windows
Imports System.Windows.Media
Imports Crono.Sql

Namespace Behaviors
Public Class ImageAnotationBehavior

    Public Shared ReadOnly AnotationProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("Anotation",
                                            GetType(Object),
                                            GetType(ImageAnotationBehavior),
                                            New PropertyMetadata(AddressOf OnAnotationChanged))

    Public Shared ReadOnly ImageSourceProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("ImageSource",
                                            GetType(ImageSource),
                                            GetType(ImageAnotationBehavior),
                                            New PropertyMetadata(AddressOf OnImageSourceChanged))

    ''' <summary>
    ''' No metadata or callback is registered, because this value is only written by
    ''' GenerateNewImageWithAnotation.
    ''' </summary>
    Public Shared ReadOnly ImageWithAnotationProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("ImageWithAnotation",
                                            GetType(ImageSource),
                                            GetType(ImageAnotationBehavior))

    Public Shared Function GetAnotation(control As DependencyObject) As Object
        Return control.GetValue(AnotationProperty)
    End Function

    Public Shared Sub SetAnotation(control As DependencyObject, value As Object)
        control.SetValue(AnotationProperty, value)
    End Sub

    Public Shared Function GetImageSource(control As DependencyObject) As ImageSource
        Return DirectCast(control.GetValue(ImageSourceProperty), ImageSource)
    End Function

    Public Shared Sub SetImageSource(control As DependencyObject, value As ImageSource)
        control.SetValue(ImageSourceProperty, value)
    End Sub

    Public Shared Function GetImageWithAnotation(control As DependencyObject) As ImageSource
        Return DirectCast(control.GetValue(ImageWithAnotationProperty), ImageSource)
    End Function

    Private Shared Sub SetImageWithAnotation(control As DependencyObject, value As ImageSource)
        control.SetValue(ImageWithAnotationProperty, value)
    End Sub

    Private Shared Sub OnImageSourceChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        GenerateNewImageWithAnotation(sender)
    End Sub

    Private Shared Sub OnAnotationChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        ' An annotation change that CronoConvert.IsEqual reports as equal to the old value skips
        ' regeneration. Image changes always regenerate.
        If CronoConvert.IsEqual(e.OldValue, e.NewValue) Then Exit Sub
        GenerateNewImageWithAnotation(sender)
    End Sub

    Private Shared Sub GenerateNewImageWithAnotation(sender As DependencyObject)
        Dim img = GetImageSource(sender)
        ' The annotation is passed as text, and the null-conditional operator gives Nothing when
        ' no annotation is set.
        img = img.AddAnotation(GetAnotation(sender)?.ToString)
        SetImageWithAnotation(sender, img)
    End Sub

End Class
End Namespace

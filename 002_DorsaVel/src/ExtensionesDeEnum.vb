' Turns enum values into bitmap images at 16, 24 or 32 pixel sizes by reading the ImageAttribute
' placed on each value. Image16, Image24 and Image32 look up the attribute and hand it to the
' matching GetBitmapImage helper. That helper converts the size-specific value only when it has
' been set.
Imports System.Windows.Media.Imaging
Imports ValmeZo
Imports Crono.Sql

Public Module ExtensionesDeEnum
    <System.Runtime.CompilerServices.Extension()>
    Public Function Image32(value As [Enum]) As BitmapImage
        ' Values with no ImageAttribute give Nothing instead of failing.
        Dim imageAtt = value.GetEnumAttribute(Of ImageAttribute)()
        If imageAtt Is Nothing Then
            Return Nothing
        End If

        Return imageAtt.GetBitmapImage32()
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function Image24(value As [Enum]) As BitmapImage
        Dim imageAtt = value.GetEnumAttribute(Of ImageAttribute)()
        If imageAtt Is Nothing Then
            Return Nothing
        End If

        Return imageAtt.GetBitmapImage24()
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function Image16(value As [Enum]) As BitmapImage
        Dim imageAtt = value.GetEnumAttribute(Of ImageAttribute)()
        If imageAtt Is Nothing Then
            Return Nothing
        End If

        Return imageAtt.GetBitmapImage16()
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function GetBitmapImage16(imageAtt As ImageAttribute) As BitmapImage
        ' With a Nothing attribute, the null-conditional makes HasValue Nothing, which If treats
        ' as False. So a missing attribute and an unset Image16 both give Nothing.
        Return If(imageAtt?.Image16.HasValue, imageAtt.Image16.Value.ToBitmapImage(), Nothing)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function GetBitmapImage24(imageAtt As ImageAttribute) As BitmapImage
        ' Same rule as the 16 pixel helper, applied to Image24.
        Return If(imageAtt?.Image24.HasValue, imageAtt.Image24.Value.ToBitmapImage(), Nothing)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function GetBitmapImage32(imageAtt As ImageAttribute) As BitmapImage
        Return If(imageAtt?.Image32.HasValue, imageAtt.Image32.Value.ToBitmapImage(), Nothing)
    End Function
End Module

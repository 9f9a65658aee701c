' Ribbon control that skips the base preview mouse-up handling when the click started inside a
' gallery and handles every other click normally.
Imports DorsaVel
Imports DorsaVel.Comandos
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.WindowsUI
Imports System.Runtime.CompilerServices
Imports System.Windows.Controls

Namespace View

    Public Class MyRibbonControl

        Inherits DevExpress.Xpf.Ribbon.RibbonControl

        Protected Overrides Sub OnPreviewMouseUp(e As System.Windows.Input.MouseButtonEventArgs)
            ' AndAlso skips the parent search for a source that is not a Visual, so such clicks
            ' count as outside a gallery.
            Dim isInGallery = TypeOf e.OriginalSource Is System.Windows.Media.Visual AndAlso DevExpress.Xpf.Core.Native.LayoutHelper.FindParentObject(Of GalleryControl)(e.OriginalSource) IsNot Nothing
            If Not isInGallery Then
                MyBase.OnPreviewMouseUp(e)
            End If
        End Sub

    End Class

End Namespace

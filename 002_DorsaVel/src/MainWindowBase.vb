' Base window built on the DevExpress themed window. Derived windows override IsAnyDocumentOpened,
' which is False here, and the template hook gives the title-bar icon horizontal spacing.
Imports System.Windows

Public Class MainWindowBase
    Inherits DevExpress.Xpf.Core.ThemedWindow

    Public Overridable ReadOnly Property IsAnyDocumentOpened As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Sub OnApplyTemplate()
        Dim PART_WindowRoot = CType(Template.FindName("PART_WindowRoot", Me), FrameworkElement)

        If PART_WindowRoot IsNot Nothing Then
            Dim iconStyle As New Style With {.TargetType = GetType(DevExpress.Xpf.Core.ThemedWindowIcon)}
            iconStyle.Setters.Add(New Setter(FrameworkElement.MarginProperty, New Thickness(10.0, 0.0, 10.0, 0.0)))
            ' Keyed by the icon type, the style applies implicitly to each ThemedWindowIcon under
            ' the window root, adding 10 units of margin on each side.
            PART_WindowRoot.Resources.Add(GetType(DevExpress.Xpf.Core.ThemedWindowIcon), iconStyle)
        End If

        MyBase.OnApplyTemplate()
    End Sub

End Class

' Adds an IsVisible switch to a grid column that swaps its width for Auto when hidden and restores
' the remembered width when it is shown again.
Imports System.Windows
Imports System.Windows.Controls

Namespace Controls
    Public Class CollapsableGridColumnDefinition
        Inherits ColumnDefinition

        Public Shared ReadOnly IsVisibleProperty As DependencyProperty = DependencyProperty.Register("IsVisible", GetType(Boolean), GetType(CollapsableGridColumnDefinition), New FrameworkPropertyMetadata(True, AddressOf OnIsVisibleChanged))

        Public Property IsVisible As Boolean
            Get
                Return CBool(Me.GetValue(IsVisibleProperty))
            End Get
            Set
                SetValue(IsVisibleProperty, value)
            End Set
        End Property

        Private LastWidth As GridLength

        Private Shared Sub OnIsVisibleChanged(cgcd As CollapsableGridColumnDefinition, e As DependencyPropertyChangedEventArgs)
            ' The width is saved only on a True-to-False change, so hiding twice cannot overwrite
            ' it with Auto; e.g. a 200px column becomes Auto when hidden and returns to 200px.
            If e.OldValue AndAlso Not e.NewValue Then
                cgcd.LastWidth = cgcd.Width
            End If
            cgcd.Width = If(e.NewValue, cgcd.LastWidth, GridLength.Auto)
        End Sub
    End Class

End Namespace

' Row counterpart of the collapsable column: IsVisible swaps the row height for Auto when hidden
' and puts the remembered height back when shown.
Imports System.Windows
Imports System.Windows.Controls

Namespace Controls
    Public Class CollapsableGridRowDefinition
        Inherits RowDefinition

        Public Shared ReadOnly IsVisibleProperty As DependencyProperty = DependencyProperty.Register("IsVisible", GetType(Boolean), GetType(CollapsableGridRowDefinition), New FrameworkPropertyMetadata(True, AddressOf OnIsVisibleChanged))

        Public Property IsVisible As Boolean
            Get
                Return CBool(Me.GetValue(IsVisibleProperty))
            End Get
            Set
                SetValue(IsVisibleProperty, value)
            End Set
        End Property

        Private LastHeight As GridLength

        Private Shared Sub OnIsVisibleChanged(cgcd As CollapsableGridRowDefinition, e As DependencyPropertyChangedEventArgs)
            ' Height is captured only on a visible-to-hidden change, e.g. a 2* row becomes Auto
            ' when hidden and 2* again when reshown.
            If e.OldValue AndAlso Not e.NewValue Then
                cgcd.LastHeight = cgcd.Height
            End If
            cgcd.Height = If(e.NewValue, cgcd.LastHeight, GridLength.Auto)
        End Sub
    End Class

End Namespace

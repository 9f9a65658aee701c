' Exposes a WPF user control's bindable settings (multi-selection flag, custom-item flag, item
' image, items source, item template and selected item) as dependency properties. Their wrappers
' only read and write the property store, so bindings, styles and code all see the same values.
' Multi-selection results are read through SelectedItems from the element named list.
' Double-clicks on items are passed on through ItemDoubleClick.
Imports ValmeZo
Imports System.Windows.Controls.Primitives
Imports System.Windows
Imports System.Windows.Media

Namespace Controls
Public Class ControlSeleccionObjeto

    ''' <summary>
    ''' Registered without metadata, so the default is False and no change callback runs. The same
    ''' holds for every dependency property here, whose defaults are False or Nothing.
    ''' </summary>
    Public Shared ReadOnly IsMultiSelectionProperty As DependencyProperty = DependencyProperty.Register("IsMultiSelection",
        GetType(Boolean), GetType(ControlSeleccionObjeto))

    Public Property IsMultiSelection() As Boolean
        Get
            Return GetValue(IsMultiSelectionProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsMultiSelectionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ShowCustomItemsProperty As DependencyProperty = DependencyProperty.Register("ShowCustomItems",
        GetType(Boolean), GetType(ControlSeleccionObjeto))

    Public Property ShowCustomItems() As Boolean
        Get
            Return GetValue(ShowCustomItemsProperty)
        End Get
        Set(value As Boolean)
            SetValue(ShowCustomItemsProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ItemsImageSourceProperty As DependencyProperty = DependencyProperty.Register("ItemsImageSource",
        GetType(ImageSource), GetType(ControlSeleccionObjeto))

    Public Property ItemsImageSource() As ImageSource
        Get
            Return GetValue(ItemsImageSourceProperty)
        End Get
        Set(value As ImageSource)
            SetValue(ItemsImageSourceProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ItemsSourceProperty As DependencyProperty = DependencyProperty.Register("ItemsSource",
        GetType(Object), GetType(ControlSeleccionObjeto))

    ''' <summary>
    ''' Typed as Object so any value can be bound; nothing checks that it is enumerable.
    ''' </summary>
    Public Property ItemsSource() As Object
        Get
            Return GetValue(ItemsSourceProperty)
        End Get
        Set(value As Object)
            SetValue(ItemsSourceProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ItemTemplateProperty As DependencyProperty = DependencyProperty.Register("ItemTemplate",
        GetType(DataTemplate), GetType(ControlSeleccionObjeto))

    Public Property ItemTemplate() As DataTemplate
        Get
            Return GetValue(ItemTemplateProperty)
        End Get
        Set(value As DataTemplate)
            SetValue(ItemTemplateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelectedItemProperty As DependencyProperty = DependencyProperty.Register("SelectedItem",
        GetType(Object), GetType(ControlSeleccionObjeto))

    Public Property SelectedItem() As Object
        Get
            Return GetValue(SelectedItemProperty)
        End Get
        Set(value As Object)
            SetValue(SelectedItemProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Not a dependency property: each read forwards to list's own collection, so callers see
    ''' selection changes as they happen but cannot assign or bind a different collection.
    ''' </summary>
    Public ReadOnly Property SelectedItems() As ObjectModel.ObservableCollection(Of Object)
        Get
            Return Me.list.SelectedItems
        End Get
    End Property

    Public Event ItemDoubleClick As Input.MouseButtonEventHandler

    Private Sub ListBoxEditItem_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' The original sender and event arguments pass through unchanged, so handlers receive the
        ' element that raised the double-click rather than this control.
        RaiseEvent ItemDoubleClick(sender, e)
    End Sub

End Class

End Namespace

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Namespace Controls
Partial Public Class ControlSeleccionObjeto

    ''' <summary>
    ''' Path, in the DataContext, of the items to list (e.g. "Table1.Columns"): ItemsSource is bound to it.
    ''' </summary>
    Public Shared ReadOnly SourceItemProperty As DependencyProperty = DependencyProperty.Register("SourceItem",
        GetType(String), GetType(ControlSeleccionObjeto), New PropertyMetadata(Nothing, AddressOf OnSourceItemChanged))

    Public Property SourceItem As String
        Get
            Return GetValue(SourceItemProperty)
        End Get
        Set(value As String)
            SetValue(SourceItemProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' True: SourceItem is followed level by level (a nested property path); False: only its last level, a
    ''' property of the DataContext itself.
    ''' </summary>
    Public Shared ReadOnly VerPropiedadNivelProperty As DependencyProperty = DependencyProperty.Register("VerPropiedadNivel",
        GetType(Boolean), GetType(ControlSeleccionObjeto), New PropertyMetadata(False, AddressOf OnSourceItemChanged))

    Public Property VerPropiedadNivel As Boolean
        Get
            Return GetValue(VerPropiedadNivelProperty)
        End Get
        Set(value As Boolean)
            SetValue(VerPropiedadNivelProperty, value)
        End Set
    End Property

    Private Shared Sub OnSourceItemChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim control = DirectCast(d, ControlSeleccionObjeto)
        If String.IsNullOrEmpty(control.SourceItem) Then
            BindingOperations.ClearBinding(control, ItemsSourceProperty)
        Else
            Dim path = If(control.VerPropiedadNivel, control.SourceItem, control.SourceItem.Split("."c).Last)
            control.SetBinding(ItemsSourceProperty, New Binding(path))
        End If
    End Sub

    ''' <summary>
    ''' Visible: the items are checked, several at once (multiple selection).
    ''' </summary>
    Public Shared ReadOnly CheckboxVisibilityProperty As DependencyProperty = DependencyProperty.Register("CheckboxVisibility",
        GetType(Visibility), GetType(ControlSeleccionObjeto), New PropertyMetadata(Visibility.Collapsed,
            Sub(d, e) DirectCast(d, ControlSeleccionObjeto).IsMultiSelection = (CType(e.NewValue, Visibility) = Visibility.Visible)))

    Public Property CheckboxVisibility As Visibility
        Get
            Return GetValue(CheckboxVisibilityProperty)
        End Get
        Set(value As Visibility)
            SetValue(CheckboxVisibilityProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' True: the items are laid out side by side, wrapping, instead of one under another.
    ''' </summary>
    Public Shared ReadOnly OrientacionHorizontalProperty As DependencyProperty = DependencyProperty.Register("OrientacionHorizontal",
        GetType(Boolean), GetType(ControlSeleccionObjeto), New PropertyMetadata(False,
            Sub(d, e)
                Dim control = DirectCast(d, ControlSeleccionObjeto)
                control.list.ItemsPanel = If(CBool(e.NewValue),
                    New ItemsPanelTemplate(New FrameworkElementFactory(GetType(WrapPanel))),
                    New ItemsPanelTemplate(New FrameworkElementFactory(GetType(VirtualizingStackPanel))))
            End Sub))

    Public Property OrientacionHorizontal As Boolean
        Get
            Return GetValue(OrientacionHorizontalProperty)
        End Get
        Set(value As Boolean)
            SetValue(OrientacionHorizontalProperty, value)
        End Set
    End Property

End Class
End Namespace

Imports ValmeZo

Namespace MarkupExtensions
''' <summary>
''' A directory location (Directory, two-way) shown by its localizator, with a button that opens the
''' location panel to choose or edit it.
''' </summary>
Public Class DirectoryExpander
    Inherits UserControl

    ''' <summary>
    ''' BindsTwoWayByDefault means a binding with no Mode writes a location chosen with the button
    ''' back to its source. OnDirectoryChanged keeps the shown text in step with the value.
    ''' </summary>
    Public Shared ReadOnly DirectoryProperty As DependencyProperty = DependencyProperty.Register("Directory", GetType(IDirectoryLocation), GetType(DirectoryExpander), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnDirectoryChanged))

    ''' <summary>
    ''' The box is read-only, so the button is the only way the user can change Directory.
    ''' </summary>
    Private ReadOnly Ruta As New TextBox With {.IsReadOnly = True, .Margin = New Thickness(5)}

    Public Sub New()
        Dim row As New DockPanel
        Dim editar As New Button With {.Content = "...", .Margin = New Thickness(5), .Padding = New Thickness(6, 0, 6, 0)}
        ' The button is docked right and added first, so the text box, as the last child, fills
        ' the remaining width.
        DockPanel.SetDock(editar, Dock.Right)
        AddHandler editar.Click, Sub() Me.Editar()
        row.Children.Add(editar)
        row.Children.Add(Ruta)
        Content = row
    End Sub

    Public Property Directory As IDirectoryLocation
        Get
            Return GetValue(DirectoryProperty)
        End Get
        Set(value As IDirectoryLocation)
            SetValue(DirectoryProperty, value)
        End Set
    End Property

    Private Sub Editar()
        ' A Nothing result means the panel was cancelled, and Directory is then left as it was.
        Dim chosen = Paneles.PanelDirectoryLocation.Show(Directory)
        If chosen IsNot Nothing Then Directory = chosen
    End Sub

    Private Shared Sub OnDirectoryChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        ' A value that is Nothing or is not an ILocation sets the text to Nothing, which empties
        ' the box.
        DirectCast(d, DirectoryExpander).Ruta.Text = TryCast(e.NewValue, ILocation)?.Localizator
    End Sub
End Class
End Namespace

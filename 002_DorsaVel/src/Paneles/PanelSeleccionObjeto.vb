Imports System.Collections
Imports ValmeZo.Language

Namespace Paneles
''' <summary>
''' A window to pick one or several objects of a list (tables, routines, columns, keys, values...),
''' described by a <see cref="PanelSeleccionObjetoOptions(Of T)"/>. The ...ResultOrDefaultSelected
''' forms give the choice when accepted and the items selected at start when cancelled.
''' </summary>
Public Class PanelSeleccionObjeto
    Inherits PanelBase

    Private ReadOnly Lista As ListBox
    Private ReadOnly Todos As CheckBox

    Private Sub New(title As String, items As IEnumerable, multiple As Boolean, showAll As Boolean, template As DataTemplate, displayPath As String, imagePath As String, selectors As IEnumerable(Of KeyValuePair(Of String, String)), size As System.Windows.Size)
        MyBase.New(If(title, String.Empty))
        ' Multiple mode toggles a row on each click without Ctrl, which is what the per-row check
        ' boxes rely on.
        Lista = New ListBox With {.ItemsSource = items, .SelectionMode = If(multiple, SelectionMode.Multiple, SelectionMode.Single), .Margin = New Thickness(3)}
        ' A template from the options wins, and then displayPath, imagePath and the selectors are
        ' not used.
        Lista.ItemTemplate = If(template, CrearPlantilla(displayPath, imagePath, selectors, multiple))
        Dim panel As New DockPanel
        If multiple AndAlso showAll Then
            Todos = New CheckBox With {.Content = Literals.All, .Margin = New Thickness(5, 3, 3, 3)}
            AddHandler Todos.Click, Sub() If Todos.IsChecked Then Lista.SelectAll() Else Lista.UnselectAll()
            ' The box is ticked only when the list has items and every one is selected. With 3 of
            ' 4 selected, or with an empty list, it stays unticked.
            AddHandler Lista.SelectionChanged, Sub() Todos.IsChecked = Lista.Items.Count > 0 AndAlso Lista.SelectedItems.Count = Lista.Items.Count
            DockPanel.SetDock(Todos, Dock.Top)
            panel.Children.Add(Todos)
        End If
        ' The list is added last, so the DockPanel fills the remaining space with it below the
        ' docked check box.
        panel.Children.Add(Lista)
        Content = panel
        StartSize = size
        ' In single mode a double-click on a row accepts; a double-click with nothing selected
        ' does nothing.
        If Not multiple Then AddHandler Lista.MouseDoubleClick, Sub() If Lista.SelectedItem IsNot Nothing Then Aceptar()
    End Sub

    ''' <summary>
    ''' An empty path gives no image. "pack:" URIs are loaded directly, and any other path goes
    ''' through Recursos.BitmapImage.
    ''' </summary>
    Private Shared Function Imagen(path As String) As ImageSource
        If String.IsNullOrEmpty(path) Then Return Nothing
        If path.StartsWith("pack:", StringComparison.OrdinalIgnoreCase) Then Return New BitmapImage(New Uri(path, UriKind.Absolute))
        Return Recursos.BitmapImage(path)
    End Function

    ''' <summary>A check box (multiple selection), the image and the text of each item.</summary>
    Private Shared Function CrearPlantilla(displayPath As String, imagePath As String, selectors As IEnumerable(Of KeyValuePair(Of String, String)), multiple As Boolean) As DataTemplate
        Dim fila As New FrameworkElementFactory(GetType(StackPanel))
        fila.SetValue(StackPanel.OrientationProperty, Orientation.Horizontal)
        If multiple Then
            Dim check As New FrameworkElementFactory(GetType(CheckBox))
            ' IsChecked binds two-way by default, so ticking the box selects its ListBoxItem and
            ' selecting the row ticks the box.
            check.SetBinding(CheckBox.IsCheckedProperty, New Binding("IsSelected") With {.RelativeSource = New RelativeSource(RelativeSourceMode.FindAncestor, GetType(ListBoxItem), 1)})
            check.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)
            fila.AppendChild(check)
        End If
        Dim plantilla As New DataTemplate
        If imagePath IsNot Nothing OrElse selectors IsNot Nothing Then
            ' The name "Icono" is what the trigger setters below target.
            Dim img As New FrameworkElementFactory(GetType(System.Windows.Controls.Image)) With {.Name = "Icono"}
            img.SetValue(System.Windows.Controls.Image.SourceProperty, Imagen(imagePath))
            img.SetValue(FrameworkElement.WidthProperty, 16.0)
            img.SetValue(FrameworkElement.HeightProperty, 16.0)
            img.SetValue(FrameworkElement.MarginProperty, New Thickness(3, 0, 3, 0))
            fila.AppendChild(img)
            For Each selector In selectors.EmptyIfNull
                ' When the item's property named by Key is True, the icon becomes the image at
                ' Value. If several selectors match, the one added later takes precedence.
                Dim trigger As New DataTrigger With {.Binding = New Binding(selector.Key), .Value = True}
                trigger.Setters.Add(New Setter(System.Windows.Controls.Image.SourceProperty, Imagen(selector.Value), "Icono"))
                plantilla.Triggers.Add(trigger)
            Next
        End If
        Dim texto As New FrameworkElementFactory(GetType(TextBlock))
        ' Without a display path the item itself is bound, so its ToString text is shown.
        texto.SetBinding(TextBlock.TextProperty, New Binding(If(String.IsNullOrEmpty(displayPath), ".", displayPath)))
        texto.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)
        fila.AppendChild(texto)
        plantilla.VisualTree = fila
        Return plantilla
    End Function

    Private Shared Function Crear(Of T)(options As PanelSeleccionObjetoOptions(Of T), multiple As Boolean) As PanelSeleccionObjeto
        Return New PanelSeleccionObjeto(options.Title, options.Items, multiple, options.ShowAllItem, options.ItemTemplate, options.DisplayTextPath, options.ImagePath, options.ImageSelectors, options.StartSize)
    End Function

    Public Shared Function SelectMultiple(Of T)(options As PanelSeleccionObjetoOptions(Of T)) As PanelResult(Of IEnumerable(Of T))
        Dim panel = Crear(options, True)
        For Each item In options.SelectedItems.EmptyIfNull
            panel.Lista.SelectedItems.Add(item)
        Next
        ' The preselected items stay selected, so an accept without any click returns them.
        If VentanaBase.MostrarVentana(panel) Then
            ' In the order of the list, not the order of the clicks.
            Dim elegidos = panel.Lista.SelectedItems.Cast(Of Object).ToList
            ' Elements are matched with Contains on the selected list, so an object listed twice
            ' in Items appears twice in the result.
            Return New PanelResult(Of IEnumerable(Of T))(options.Items.Where(Function(i) elegidos.Contains(i)).ToList, True)
        End If
        Return PanelResult(Of IEnumerable(Of T)).Cancelled
    End Function

    Public Shared Function SelectMultipleResultOrDefaultSelected(Of T)(options As PanelSeleccionObjetoOptions(Of T)) As IEnumerable(Of T)
        Dim r = SelectMultiple(options)
        ' On cancel the starting selection is returned as it was given, Nothing included.
        Return If(r.IsAccepted, r.Value, options.SelectedItems)
    End Function

    Public Shared Function SelectSingle(Of T)(options As PanelSeleccionObjetoOptions(Of T)) As PanelResult(Of T)
        Dim panel = Crear(options, False)
        If options.SelectedItem IsNot Nothing Then panel.Lista.SelectedItem = options.SelectedItem
        ' Accepting with no row selected is reported as Cancelled, the same as closing.
        If VentanaBase.MostrarVentana(panel) AndAlso panel.Lista.SelectedItem IsNot Nothing Then
            Return New PanelResult(Of T)(CType(panel.Lista.SelectedItem, T), True)
        End If
        Return PanelResult(Of T).Cancelled
    End Function

    Public Shared Function SelectSingleResultOrDefaultSelected(Of T)(options As PanelSeleccionObjetoOptions(Of T)) As T
        Dim r = SelectSingle(options)
        ' On cancel, or on accept with nothing selected, the caller gets options.SelectedItem
        ' back.
        Return If(r.IsAccepted, r.Value, options.SelectedItem)
    End Function
End Class
End Namespace

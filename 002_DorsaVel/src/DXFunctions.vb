' Builds DevExpress WPF bar items and popup menus from Comando objects, and loads DevExpress
' images and theme colors. A Comando with sub-commands becomes a BarSubItem built recursively, a
' checkable one becomes a BarCheckItem, and any other becomes a BarButtonItem. Each item gets a
' unique name, a glyph, content, a data context and the Comando itself as its command. A Nothing
' command or bar item becomes a separator. Popup menus then merge one shared resource dictionary.
Imports ValmeZo
Imports DevExpress.Images
Imports DevExpress.Utils.Design
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Utils.Themes
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Public Module DXFunctions
    ''' <summary>
    ''' Loaded once, when the module is first used, from a pack URI. AplicarFixBarItems adds this
    ''' same instance to every popup menu built here.
    ''' </summary>
    Private ReadOnly FixBarItemsUnderscore As ResourceDictionary = New ResourceDictionary() With {.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/FixBarItems.xaml", UriKind.Absolute)}
    Public Function CrearPopUpMenu(comandos As IEnumerable(Of Comando)) As PopupMenu
        If comandos Is Nothing Then Return Nothing
        Return CrearPopUpMenu(comandos.Select(Function(c) CrearBarItem(c)))
    End Function

    Public Function CrearPopUpMenu(barItems As IEnumerable(Of BarItem)) As PopupMenu
        ' Null or empty input gives Nothing instead of an empty menu, so callers must check the
        ' result before showing it.
        If barItems Is Nothing OrElse barItems.Count = 0 Then Return Nothing
        Dim newPopup = New PopupMenu()
        ' Nothing entries mark where separators go, and they are converted before being added.
        newPopup.Items.AddRange(ReplaceNullForSeparators(barItems))
        AplicarFixBarItems(newPopup)
        Return newPopup
    End Function
    ''' <summary>
    ''' Order is kept and each Nothing becomes a new separator; for example, {A, Nothing, B} gives
    ''' {A, separator, B}.
    ''' </summary>
    Public Function ReplaceNullForSeparators(barItems As IEnumerable(Of BarItem)) As IEnumerable(Of BarItem)
        Dim result As New List(Of BarItem)
        For Each barItem In barItems.ToList
            If barItem Is Nothing Then
                result.Add(New BarItemSeparator)
            Else
                result.Add(barItem)
            End If
        Next
        Return result
    End Function
    Public Sub AplicarFixBarItems(pm As PopupMenu)
        pm.Resources.MergedDictionaries.Add(FixBarItemsUnderscore)
    End Sub

    <Runtime.CompilerServices.Extension>
    Public Function CreateBarItems(items As IEnumerable(Of Comando)) As IEnumerable(Of BarItem)
        Return CreateBarItems(items, False)
    End Function

    Public Function CreateBarItems(items As IEnumerable(Of Comando), bindEnabledToVisibility As Boolean) As IEnumerable(Of BarItem)
        ' ToList builds the items once, so enumerating the result again does not create new bar
        ' items.
        Return items.Select(Function(item) CrearBarItem(item, bindEnabledToVisibility)).ToList
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function CrearBarItem(item As Comando, bindEnabledToVisible As Boolean) As BarItem
        If item Is Nothing Then Return New BarItemSeparator
        Dim bi As BarItem
        ' SubComandos is read without a null check, so it must never be Nothing. Sub-items use the
        ' one-argument overload, so bindEnabledToVisible is not passed down, and each sub-item
        ' binds visibility only if its own BindVisibility is set.
        If item.SubComandos.Count > 0 Then
            bi = New BarSubItem()
            For Each c In item.SubComandos
                CType(bi, BarSubItem).ItemLinks.Add(CrearBarItem(c))
            Next
        ElseIf item.IsCheckable Then
            Dim checkItem = New BarCheckItem()
            BindIsCheckedFromCommand(checkItem, item)
            bi = checkItem
        Else
            bi = New BarButtonItem()
        End If

        AssignUniqueName(bi, item.Name)

        bi.Glyph = item.Icono
        bi.Content = item.Name
        bi.DataContext = item.DataContext
        ' The Comando itself is the item's command, so its CanExecute and Execute drive the item.
        bi.Command = item
        ' With this binding, the item is hidden whenever it is disabled.
        If bindEnabledToVisible OrElse item.BindVisibility Then BindEnabledToVisibility(bi)
        Return bi
    End Function
    Public Sub BindEnabledToVisibility(bi As BarItem)
        ' IsVisible follows the item's own IsEnabled through a binding relative to itself.
        bi.SetBinding(BarItem.IsVisibleProperty, New Binding("IsEnabled") With {.RelativeSource = RelativeSource.Self})
    End Sub
    Public Sub BindIsCheckedFromCommand(bi As BarCheckItem, item As Comando)
        If item.BindingPath IsNot Nothing Then
            ' BindingPath takes priority. The checked state is bound two-way to that path on the
            ' DataContext, through AreEqualConverter, with BindingParameter as the converter
            ' parameter.
            bi.SetBinding(BarCheckItem.IsCheckedProperty, New Binding(item.BindingPath) With {.Converter = Converters.AreEqualConverter.Singleton, .ConverterParameter = item.BindingParameter, .Mode = BindingMode.TwoWay})
        ElseIf item.IsCheckedFunction IsNot Nothing Then
            ' Otherwise the checked state follows the command's IsChecked one-way. If neither
            ' BindingPath nor IsCheckedFunction is set, no binding is made.
            bi.SetBinding(BarCheckItem.IsCheckedProperty, New Binding($"Command.IsChecked") With {.Mode = BindingMode.OneWay, .RelativeSource = RelativeSource.Self})
        End If
    End Sub
    <Runtime.CompilerServices.Extension>
    Public Function CrearBarItem(item As Comando) As BarItem
        Return CrearBarItem(item, False)
    End Function

    ''' <summary>
    ''' Builds and seals a template whose root is a ContentControl that calls OnItemTemplateLoaded
    ''' when it is loaded.
    ''' </summary>
    Private Function GenerateItemTemplate(itemTemplate As Func(Of Object, Comando)) As DataTemplate
        Dim dt = New DataTemplate()
        Dim itemFactory = New FrameworkElementFactory(GetType(System.Windows.Controls.ContentControl))
        itemFactory.AddHandler(FrameworkElement.LoadedEvent, New RoutedEventHandler(AddressOf OnItemTemplateLoaded))
        dt.VisualTree = itemFactory
        dt.Seal()
        Return dt
    End Function
    Private Sub OnItemTemplateLoaded(sender As Object, e As RoutedEventArgs)
        Dim item = DirectCast(sender, BarButtonItem)
        ' Expects Tag to hold a function that maps the item's DataContext to a Comando, whose Name
        ' becomes the content.
        Dim func = DirectCast(item.Tag, Func(Of Object, Comando))
        item.Content = func.Invoke(item.DataContext).Name
        RemoveHandler item.PreviewMouseMove, AddressOf OnItemTemplateLoaded
    End Sub

    <Runtime.CompilerServices.Extension>
    Public Sub AssignUniqueName(bi As BarItem, name As String)
        'Explicación: Los itemLink tienen un nombre que debe de ser único. Como los estilos son IMPLICIT los nombres de estilo y los item link
        '  se les asignan siguiendo un convenio propio.

        'Esto mande asignar un nombre si los items no tienen nombre.
        'le puse al nombre una palabra al principio por que si el nombre es solo un número me daba error.
        'le puse una parte random para evitar que parpadee. con el nombre solo se crearían más si se repiten 
        If name IsNot Nothing Then bi.Name = "x" & Regex.Replace(name, "\W", String.Empty) & RandomAlphabetKey()
    End Sub

    ''' <summary>
    ''' Draws letters until 16 are accepted, skipping any letter equal to the previous one, so no
    ''' two adjacent characters are the same.
    ''' </summary>
    Private Function RandomAlphabetKey() As String
        Dim result As New Text.StringBuilder(16)
        Dim lastLetter = String.Empty
        Do While result.Length < 16
            Dim newLetter = CStr(Global.ValmeZo.Random.NextLetter())
            If Not newLetter.Equals(lastLetter) Then
                result.Append(newLetter)
                lastLetter = newLetter
            End If
        Loop
        Return result.ToString
    End Function
    'Las imagenes de Dev esta inde los recursos de la aplicacion, por lo que no se pueden cargar desde la libreria com
    'las cargo desde el assemblie de Dorsavel
    Public Function CargarImagenDevExpress(grupo As String, nombre As String) As ImageSource
        ' Loads the colored variant, from the "images" folder.
        Return DirectCast(LoadDxImage(ImageType.Colored, grupo, nombre), ImageSource)
    End Function
    Public Function LoadGreyScaleDxImage(group As String, name As String) As ImageSource
        Return DirectCast(LoadDxImage(ImageType.GrayScaled, group, name), ImageSource)
    End Function
    Private Function LoadDxImage(imgType As ImageType, folder As String, fileName As String) As Object
        Dim path = "images"
        If imgType = ImageType.GrayScaled Then path = "grayscaleimages"
        ' The key is lowercased and built as path/folder/file; for example, ("Actions",
        ' "Open.png") gives "images/actions/open.png". OnLoad reads all pixels when the frame is
        ' created.
        Return BitmapFrame.Create(ImageResourceCache.Default.GetResource($"{path}/{folder.ToLower()}/{fileName.ToLower()}"),
                BitmapCreateOptions.PreservePixelFormat,
                BitmapCacheOption.OnLoad)
    End Function


    ''' <summary>
    ''' Retorna el color definido en el tema actual
    ''' </summary>
    ''' <param name="resourceName">recurso en el tema aplicado a buscar en la coleccion de recursos de la app</param>
    Public Function GetThemePaletteColor(resourceName As String) As SolidColorBrush
        Dim ap = Application.Current
        ' Looks up a palette brush for the given name in the theme the application is currently
        ' using. It returns Nothing when no such resource is found.
        Return CType(ap.TryFindResource(New PaletteBrushThemeKeyExtension With {.ResourceKey = resourceName, .ThemeName = ThemeManager.ActualApplicationThemeName}), SolidColorBrush)
    End Function

    ''' <summary>
    ''' This is a lazy iterator, so every enumeration creates new bar items.
    ''' </summary>
    Public Iterator Function CreateBarItemsIsEnabledBindedToCommand(items As IEnumerable(Of Comando)) As IEnumerable(Of BarItem)
        For Each l In items.Select(Function(c) CrearBarItem(c))
            If l.Command IsNot Nothing Then
                l.Command.CanExecute(l.CommandParameter)
                ' The CanExecute result is not used here. The item's enabled state comes from
                ' binding to the command's IsEnabled.
                l.SetBinding(ContentElement.IsEnabledProperty, New Binding("Command" + "." + "IsEnabled") With {.RelativeSource = RelativeSource.Self})
            End If
            Yield l
        Next
    End Function
End Module

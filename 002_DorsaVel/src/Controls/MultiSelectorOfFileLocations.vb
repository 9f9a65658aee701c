Imports System.Collections
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo
Imports ValmeZo.Language

Namespace Controls
''' <summary>
''' The files of a list (SelectedFiles) chosen from disk, starting in BaseFolder and filtered by
''' FileExtensions (".ext" or "ext", several separated by ';'). Each chosen file enters the list as a
''' FileLocation, or as an item of the list's type built from one (a constructor taking a FileLocation).
''' ShowOpenFileCommand adds a command that opens the selected file.
''' </summary>
Public Class MultiSelectorOfFileLocations
    Inherits UserControl

    ''' <summary>
    ''' Only used as the dialog's starting directory; Nothing leaves the dialog at its own default.
    ''' </summary>
    Public Shared ReadOnly BaseFolderProperty As DependencyProperty = DependencyProperty.Register("BaseFolder",
        GetType(DirectoryInfo), GetType(MultiSelectorOfFileLocations))

    ''' <summary>
    ''' The list becomes the ListBox's ItemsSource and is changed in place by Add and Delete, so it
    ''' must accept Add and Remove; the code calls Items.Refresh after each edit so the box shows
    ''' the change.
    ''' </summary>
    Public Shared ReadOnly SelectedFilesProperty As DependencyProperty = DependencyProperty.Register("SelectedFiles",
        GetType(IList), GetType(MultiSelectorOfFileLocations),
        New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, Sub(d, e) DirectCast(d, MultiSelectorOfFileLocations).Lista.ItemsSource = CType(e.NewValue, IList)))

    ''' <summary>
    ''' Read through Filter each time the dialog opens.
    ''' </summary>
    Public Shared ReadOnly FileExtensionsProperty As DependencyProperty = DependencyProperty.Register("FileExtensions",
        GetType(String), GetType(MultiSelectorOfFileLocations))

    ''' <summary>
    ''' Only toggles the Open button between visible and collapsed; its default False keeps the
    ''' button collapsed as the constructor leaves it.
    ''' </summary>
    Public Shared ReadOnly ShowOpenFileCommandProperty As DependencyProperty = DependencyProperty.Register("ShowOpenFileCommand",
        GetType(Boolean), GetType(MultiSelectorOfFileLocations), New PropertyMetadata(False, Sub(d, e) DirectCast(d, MultiSelectorOfFileLocations).OpenButton.Visibility = If(CBool(e.NewValue), Visibility.Visible, Visibility.Collapsed)))

    Public Property BaseFolder As DirectoryInfo
        Get
            Return GetValue(BaseFolderProperty)
        End Get
        Set(value As DirectoryInfo)
            SetValue(BaseFolderProperty, value)
        End Set
    End Property

    Public Property SelectedFiles As IList
        Get
            Return GetValue(SelectedFilesProperty)
        End Get
        Set(value As IList)
            SetValue(SelectedFilesProperty, value)
        End Set
    End Property

    Public Property FileExtensions As String
        Get
            Return GetValue(FileExtensionsProperty)
        End Get
        Set(value As String)
            SetValue(FileExtensionsProperty, value)
        End Set
    End Property

    Public Property ShowOpenFileCommand As Boolean
        Get
            Return GetValue(ShowOpenFileCommandProperty)
        End Get
        Set(value As Boolean)
            SetValue(ShowOpenFileCommandProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Extended selection lets Delete remove several files at once.
    ''' </summary>
    Private ReadOnly Lista As New ListBox With {.Margin = New Thickness(4), .SelectionMode = SelectionMode.Extended}
    Private ReadOnly OpenButton As Button

    Public Sub New()
        Dim root As New DockPanel
        Dim buttons As New StackPanel With {.Margin = New Thickness(4)}
        ' The buttons dock on the right; the ListBox, added last, fills the rest of the panel.
        buttons.Children.Add(CommandButton(Literals.Add, AddressOf AddFiles))
        buttons.Children.Add(CommandButton(Literals.Delete, AddressOf RemoveSelected))
        OpenButton = CommandButton(Literals.Open, AddressOf OpenSelected)
        OpenButton.Visibility = Visibility.Collapsed
        buttons.Children.Add(OpenButton)
        DockPanel.SetDock(buttons, Dock.Right)
        root.Children.Add(buttons)
        root.Children.Add(Lista)
        Content = root
    End Sub

    ''' <summary>
    ''' Wraps an action without parameters as the click handler of a new button.
    ''' </summary>
    Private Shared Function CommandButton(caption As String, action As Action) As Button
        Dim b As New Button With {.Content = caption, .Margin = New Thickness(0, 0, 0, 4), .Padding = New Thickness(8, 2, 8, 2)}
        AddHandler b.Click, Sub() action()
        Return b
    End Function

    Private ReadOnly Property Filter As String
        Get
            ' Spaces, a leading "*" and a leading "." are stripped and empty entries dropped: "
            ' .sql; *.txt ;;" gives "*.sql" and "*.txt".
            Dim patterns = If(FileExtensions, String.Empty).Split(";"c).Select(Function(x) x.Trim.TrimStart("*"c).TrimStart("."c)).Where(Function(x) x <> String.Empty).Select(Function(x) "*." & x).ToList
            ' No usable extension shows all files.
            If patterns.Count = 0 Then Return "*.*|*.*"
            ' The same pattern list serves as the filter's description and its pattern:
            ' "*.sql;*.txt|*.sql;*.txt".
            Return String.Join(";", patterns) & "|" & String.Join(";", patterns)
        End Get
    End Property

    Private Sub AddFiles()
        ' Without a list there is nothing to add to, so the dialog is not shown.
        If SelectedFiles Is Nothing Then Exit Sub
        Dim dialog As New Microsoft.Win32.OpenFileDialog With {.Multiselect = True, .Filter = Filter}
        If BaseFolder IsNot Nothing Then dialog.InitialDirectory = BaseFolder.FullName
        ' ShowDialog returns a nullable Boolean; a cancel or Nothing ends here without changes.
        If dialog.ShowDialog <> True Then Exit Sub
        ' The list's element type decides whether each file is added as a FileLocation or wrapped
        ' in another item.
        Dim itemType = ItemTypeOf(SelectedFiles)
        For Each fileName In dialog.FileNames
            ' A file already in the list, compared by path without regard to case, is skipped.
            If SelectedFiles.Cast(Of Object).Any(Function(item) String.Equals(PathOf(item), fileName, StringComparison.OrdinalIgnoreCase)) Then Continue For
            Dim location As New FileLocation(New FileInfo(fileName))
            ' A list of FileLocation or of a base type such as Object takes the location itself;
            ' any other element type is built from the location and throws when it has no
            ' constructor taking one.
            SelectedFiles.Add(If(itemType.IsAssignableFrom(GetType(FileLocation)), location, Activator.CreateInstance(itemType, location)))
        Next
        Lista.Items.Refresh()
    End Sub

    Private Sub RemoveSelected()
        ' Copied first, since removing items from the source changes SelectedItems while it would
        ' be enumerated.
        For Each item In Lista.SelectedItems.Cast(Of Object).ToList
            SelectedFiles.Remove(item)
        Next
        Lista.Items.Refresh()
    End Sub

    Private Sub OpenSelected()
        ' Only the selected item is opened; with nothing selected, or an item without a path,
        ' nothing happens.
        Dim path = PathOf(Lista.SelectedItem)
        If path Is Nothing Then Exit Sub
        ' Shell execution opens the file with the program associated with its type.
        Process.Start(New ProcessStartInfo(path) With {.UseShellExecute = True})
    End Sub

    ''' <summary>
    ''' The full path of an item: a FileLocation's, or that of the Location (a FileLocation) the item wraps.
    ''' </summary>
    Private Shared Function PathOf(item As Object) As String
        Dim location = TryCast(item, FileLocation)
        If location Is Nothing AndAlso item IsNot Nothing Then
            ' Items that are not FileLocations are read through a property named Location; one
            ' without it, or holding something else, gives no path.
            location = TryCast(item.GetType.GetProperty("Location")?.GetValue(item), FileLocation)
        End If
        ' Localizator is taken as the file's full path, for comparing and opening.
        Return location?.Localizator
    End Function

    Private Shared Function ItemTypeOf(list As IList) As Type
        Dim t = list.GetType
        ' For a List(Of FileLocation) this finds IList(Of FileLocation) and gives FileLocation; a
        ' non-generic list such as ArrayList gives Object.
        Dim listType = t.GetInterfaces.Concat({t}).FirstOrDefault(Function(i) i.IsGenericType AndAlso i.GetGenericTypeDefinition Is GetType(IList(Of )))
        Return If(listType?.GetGenericArguments.First, GetType(Object))
    End Function

End Class
End Namespace

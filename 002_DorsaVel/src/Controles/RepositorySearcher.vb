Imports System.IO
Imports ValmeZo

Namespace Controles
''' <summary>
''' Lists the files found under ScanRootDirectory (all subfolders), only those of the given Extensions
''' when set, with a text box that filters them by name. A double click opens a copy of the file. ServerUri and
''' ServerChanger tell which server (and which panel choosing it) the list belongs to.
''' </summary>
Public Class RepositorySearcher
    Inherits UserControl

    ''' <summary>
    ''' A change of either ScanRootDirectory or Extensions starts a new Buscar. Setting both in a
    ''' row starts two scans, and only the later one's result is kept.
    ''' </summary>
    Public Shared ReadOnly ScanRootDirectoryProperty As DependencyProperty = DependencyProperty.Register("ScanRootDirectory", GetType(IDirectoryLocation), GetType(RepositorySearcher), New FrameworkPropertyMetadata(Nothing, AddressOf OnScanChanged))
    Public Shared ReadOnly ExtensionsProperty As DependencyProperty = DependencyProperty.Register("Extensions", GetType(IEnumerable(Of FileExtensions)), GetType(RepositorySearcher), New FrameworkPropertyMetadata(Nothing, AddressOf OnScanChanged))
    ''' <summary>
    ''' ServerUri and ServerChanger have no change callback, so setting them never starts a scan.
    ''' </summary>
    Public Shared ReadOnly ServerUriProperty As DependencyProperty = DependencyProperty.Register("ServerUri", GetType(Uri), GetType(RepositorySearcher))
    Public Shared ReadOnly ServerChangerProperty As DependencyProperty = DependencyProperty.Register("ServerChanger", GetType(Object), GetType(RepositorySearcher))

    Private ReadOnly Filtro As New TextBox With {.Margin = New Thickness(2)}
    Private ReadOnly Archivos As New ListView
    Private Todos As List(Of IFileLocation) = New List(Of IFileLocation)
    Private Busqueda As Integer

    Public Sub New()
        Dim panel As New DockPanel
        DockPanel.SetDock(Filtro, Dock.Top)
        panel.Children.Add(Filtro)
        panel.Children.Add(Archivos)
        ' Items display their Localizator, which is also the text Mostrar filters on.
        Archivos.DisplayMemberPath = NameOf(ILocation.Localizator)
        AddHandler Filtro.TextChanged, Sub() Mostrar()
        AddHandler Archivos.MouseDoubleClick, Sub() Abrir()
        Content = panel
    End Sub

    Public Property ScanRootDirectory As IDirectoryLocation
        Get
            Return GetValue(ScanRootDirectoryProperty)
        End Get
        Set(value As IDirectoryLocation)
            SetValue(ScanRootDirectoryProperty, value)
        End Set
    End Property

    Public Property Extensions As IEnumerable(Of FileExtensions)
        Get
            Return GetValue(ExtensionsProperty)
        End Get
        Set(value As IEnumerable(Of FileExtensions))
            SetValue(ExtensionsProperty, value)
        End Set
    End Property

    Public Property ServerUri As Uri
        Get
            Return GetValue(ServerUriProperty)
        End Get
        Set(value As Uri)
            SetValue(ServerUriProperty, value)
        End Set
    End Property

    Public Property ServerChanger As Object
        Get
            Return GetValue(ServerChangerProperty)
        End Get
        Set(value As Object)
            SetValue(ServerChangerProperty, value)
        End Set
    End Property

    Private Shared Sub OnScanChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, RepositorySearcher).Buscar()
    End Sub

    ''' <summary>
    ''' Scans the directory off the UI thread; a newer scan started meanwhile wins.
    ''' </summary>
    Private Async Sub Buscar()
        ' Each scan takes the next number. Example: scans 1 and 2 start; when scan 1 finishes,
        ' Busqueda is 2 and estaBusqueda is 1, so its result is dropped at the check after the
        ' await.
        Busqueda += 1
        Dim estaBusqueda = Busqueda
        ' The dependency properties are read here on the UI thread, before Task.Run. Extensions is
        ' copied into a list, so the background filter tests a fixed snapshot.
        Dim root = ScanRootDirectory
        Dim exts = Extensions?.ToList
        Dim found As New List(Of IFileLocation)
        If root IsNot Nothing Then
            Try
                ' A null or empty extension list keeps every file. Otherwise a file passes only
                ' when its FileExtension is in the list.
                found = Await Task.Run(Function() root.GetFiles("*", SearchOption.AllDirectories).
                                           Where(Function(f) exts.IsNullOrEmpty OrElse exts.Contains(f.FileExtension)).ToList)
            Catch ex As Exception
                ' After a shown error, found is still the empty list. A failed scan that is still
                ' the latest therefore empties the list.
                UserInteraction.Box(ex)
            End Try
        End If
        If estaBusqueda <> Busqueda Then Return
        Todos = found
        Mostrar()
    End Sub

    Private Sub Mostrar()
        Dim text = Filtro.Text
        ' Matching is a case-insensitive substring test, so "rep" matches "Reports.xlsx". A null
        ' Localizator counts as empty text and passes only when the filter is empty.
        Archivos.ItemsSource = Todos.Where(Function(f) String.IsNullOrEmpty(text) OrElse If(f.Localizator, "").IndexOf(text, StringComparison.OrdinalIgnoreCase) >= 0).ToList
    End Sub

    Private Sub Abrir()
        Dim selected = TryCast(Archivos.SelectedItem, IFileLocation)
        If selected Is Nothing Then Return
        Try
            ' Remote files are read into a temporary copy, which is opened with its program.
            Dim copy As New FileInfo(Path.Combine(Path.GetTempPath(), selected.FileName))
            File.WriteAllBytes(copy.FullName, selected.ReadAllBytes())
            copy.Start()
        Catch ex As Exception
            UserInteraction.Box(ex)
        End Try
    End Sub
End Class
End Namespace

Imports System.IO

Namespace Controls
''' <summary>
''' The local directory of a location: a FolderSelector whose folder is also exposed (two-way) as
''' Directorio.
''' </summary>
Public Class RutaLocalSelector
    Inherits FolderSelector

    ''' <summary>
    ''' Two-way by default so a bound location gets every folder picked or typed in the base
    ''' selector.
    ''' </summary>
    Public Shared ReadOnly DirectorioProperty As DependencyProperty = DependencyProperty.Register("Directorio", GetType(DirectoryInfo), GetType(RutaLocalSelector), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnDirectorioChanged))

    Public Property Directorio As DirectoryInfo
        Get
            Return GetValue(DirectorioProperty)
        End Get
        Set(value As DirectoryInfo)
            SetValue(DirectorioProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' After the base class has updated the text, the folder is copied to Directorio; the reference
    ''' check stops the loop when OnDirectorioChanged sets Folder back to the same instance.
    ''' </summary>
    Protected Overrides Sub OnFolderChanged(folder As DirectoryInfo)
        MyBase.OnFolderChanged(folder)
        If Directorio IsNot folder Then Directorio = folder
    End Sub

    Private Shared Sub OnDirectorioChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim s = DirectCast(d, RutaLocalSelector)
        ' Setting Folder runs OnFolderChanged, which updates the text and then finds Directorio
        ' already the same object, so the exchange ends after one round.
        If s.Folder IsNot e.NewValue Then s.Folder = TryCast(e.NewValue, DirectoryInfo)
    End Sub
End Class
End Namespace

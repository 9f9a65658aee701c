Imports System.IO

Namespace Controls
''' <summary>
''' A folder path with a browse button: Folder is the chosen directory (two-way); typing a path sets it
''' too.
''' </summary>
Public Class FolderSelector
    Inherits SelectorConCampos

    ''' <summary>
    ''' Two-way by default, so a pick or a typed path reaches the bound source; each change goes
    ''' through OnFolderPropertyChanged, which rewrites the text box.
    ''' </summary>
    Public Shared ReadOnly FolderProperty As DependencyProperty = DependencyProperty.Register("Folder", GetType(DirectoryInfo), GetType(FolderSelector), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnFolderPropertyChanged))

    Private ReadOnly Ruta As New TextBox
    ''' <summary>
    ''' True only while OnFolderChanged writes the folder's path into Ruta; TomarRuta returns at
    ''' once while it is set.
    ''' </summary>
    Private Sincronizando As Boolean

    Public Sub New()
        Dim row As New DockPanel
        Dim browse As New Button With {.Content = "...", .Padding = New Thickness(6, 0, 6, 0), .Margin = New Thickness(2, 0, 0, 0)}
        DockPanel.SetDock(browse, Dock.Right)
        AddHandler browse.Click, Sub() Examinar()
        ' A typed path is taken only when the box loses focus, not on each keystroke.
        AddHandler Ruta.LostFocus, Sub() TomarRuta()
        row.Children.Add(browse)
        row.Children.Add(Ruta)
        Campos.Children.Add(row)
    End Sub

    Public Property Folder As DirectoryInfo
        Get
            Return GetValue(FolderProperty)
        End Get
        Set(value As DirectoryInfo)
            SetValue(FolderProperty, value)
        End Set
    End Property

    Private Sub Examinar()
        ' The dialog opens at the current Folder; a Nothing result (no choice) leaves Folder as it
        ' was.
        Dim selected = SelectFolderDialog.SelectFolder(New SelectFolderDialogOptions With {.InitialDirectory = Folder, .CallingWindow = Window.GetWindow(Me)})
        If selected IsNot Nothing Then Folder = selected
    End Sub

    Private Sub TomarRuta()
        If Sincronizando Then Return
        Dim text = Ruta.Text.Trim
        If text.Length = 0 Then
            Folder = Nothing
        ElseIf Folder Is Nothing OrElse Not String.Equals(Folder.FullName, text, StringComparison.OrdinalIgnoreCase) Then
            Try
                ' The directory need not exist; a path the constructor rejects is shown to the
                ' user and Folder keeps its old value.
                Folder = New DirectoryInfo(text)
            Catch ex As Exception
                UserInteraction.Box(ex)
            End Try
        End If
    End Sub

    Protected Overridable Sub OnFolderChanged(folder As DirectoryInfo)
        Sincronizando = True
        ' A Nothing folder empties the box.
        Ruta.Text = folder?.FullName
        Sincronizando = False
    End Sub

    Private Shared Sub OnFolderPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        ' Goes through the overridable OnFolderChanged so derived selectors can react to every
        ' change, including ones from bindings.
        DirectCast(d, FolderSelector).OnFolderChanged(TryCast(e.NewValue, DirectoryInfo))
    End Sub
End Class
End Namespace

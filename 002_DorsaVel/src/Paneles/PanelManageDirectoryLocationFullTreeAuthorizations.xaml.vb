Imports System.Collections.ObjectModel
Imports System.Windows
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql

Namespace Paneles
''' <summary>
''' The own authorizations of a folder and of every folder below it (the "Auth" header of each
''' folder's config file), with the ones the selected folder inherits. Changes are written on
''' accept, only for the folders that changed.
''' </summary>
Public Class PanelManageDirectoryLocationFullTreeAuthorizations
    Inherits PanelBase

    ''' <summary>
    ''' One folder of the tree: its path under the root, its own rules and the inherited ones.
    ''' </summary>
    Public Class FolderAuthorizations
        Public Property Location As IDirectoryLocation
        Public Property Text As String
        Public Property Own As ObservableCollection(Of IAuthorization)
        Public Property Inherited As List(Of IAuthorization)
        Public Property Changed As Boolean
    End Class

    Public ReadOnly Property Folders As New List(Of FolderAuthorizations)

    Public ReadOnly Property AddCommand As Comando
    Public ReadOnly Property EditCommand As Comando
    Public ReadOnly Property DeleteCommand As Comando

    Private ReadOnly Manager As ActiveDirectoryUserAuthorizationsManager

    Private Sub New(root As IDirectoryLocation, manager As ActiveDirectoryUserAuthorizationsManager)
        MyBase.New(Literals.ManageAuthorizations)
        InitializeComponent()
        Me.Manager = manager
        AddFolders(root, root.DirectoryName)

        AddCommand = New Comando(Sub() AddAuthorization(), Function() SelectedFolder IsNot Nothing)
        EditCommand = New Comando(Sub() EditAuthorization(), Function() SelectedAuthorization IsNot Nothing)
        DeleteCommand = New Comando(Sub() DeleteAuthorization(), Function() SelectedAuthorization IsNot Nothing)

        StartSize = New Size(700, 450)
        AcceptIconVisible = False
        DataContext = Me
    End Sub

    ''' <summary>
    ''' The folder and, below it, all its sub-folders, each after its parent.
    ''' </summary>
    Private Sub AddFolders(dir As IDirectoryLocation, text As String)
        Folders.Add(New FolderAuthorizations With {
                    .Location = dir,
                    .Text = text,
                    .Own = New ObservableCollection(Of IAuthorization)(dir.OwnAuthorizations(True).EmptyIfNull),
                    .Inherited = dir.ParentDirectory.Authorizations.ToList})
        For Each d In dir.GetDirectories.EmptyIfNull.OrderBy(Function(x) x.DirectoryName)
            AddFolders(d, $"{text}\{d.DirectoryName}")
        Next
    End Sub

    Private ReadOnly Property SelectedFolder As FolderAuthorizations
        Get
            Return TryCast(FolderList.SelectedItem, FolderAuthorizations)
        End Get
    End Property

    Private ReadOnly Property SelectedAuthorization As IAuthorization
        Get
            Return TryCast(AuthorizationList.SelectedItem, IAuthorization)
        End Get
    End Property

    Private Sub AddAuthorization()
        Dim auth = Manager.NewAuthorization()
        If auth Is Nothing Then Exit Sub
        SelectedFolder.Own.Add(auth)
        SelectedFolder.Changed = True
    End Sub

    Private Sub EditAuthorization()
        Dim folder = SelectedFolder
        Dim auth = SelectedAuthorization
        If Not Manager.Edit(auth) Then Exit Sub
        ' Replaced in place so the list shows the edited text.
        folder.Own(folder.Own.IndexOf(auth)) = auth
        folder.Changed = True
    End Sub

    Private Sub DeleteAuthorization()
        If Not UserInteraction.Question(String.Format(Literals.AskDeleteParameterBetweenQuotes, SelectedAuthorization)) Then Exit Sub
        SelectedFolder.Own.Remove(SelectedAuthorization)
        SelectedFolder.Changed = True
    End Sub

    ''' <summary>
    ''' Writes the rules of the changed folders into their config files and refreshes the cached
    ''' rules of each one.
    ''' </summary>
    Public Overrides Function GuardarCambios() As Boolean
        For Each f In Folders.Where(Function(x) x.Changed)
            f.Location.ConfigFile.WriteHeaderProperty(Of List(Of IAuthorization))("Auth", f.Own.ToList)
            f.Location.OwnAuthorizations(True)
        Next
        Return MyBase.GuardarCambios()
    End Function

    Public Shared Function Show(root As IDirectoryLocation, manager As ActiveDirectoryUserAuthorizationsManager) As Boolean
        Return VentanaBase.MostrarVentana(New PanelManageDirectoryLocationFullTreeAuthorizations(root, manager))
    End Function

End Class
End Namespace

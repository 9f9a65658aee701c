' Builds a tree of project folders and files for the view. A root node yields one folder node for
' the project folder, and each folder node lazily yields its visible subfolders and then its
' visible files. Folder nodes listen to the project's file-change event, remove children whose
' file or folder is gone, and rebuild when the child count no longer matches the disk. Before any
' rebuild, the folder nodes being dropped are detached so they stop receiving that event. File
' nodes hold the matching project file, if there is one, and refresh their style, icon and
' commands whenever it is set or excluded.
Imports System.IO
Imports System.Windows
Imports ClosedXML.Excel
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Etl.Core
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Paneles

Namespace View
Public Class NodoArchivos : Inherits NodoCarpeta

    Public Sub New(pyto As Proyecto)
        Texto = Literals.ProjectFiles
        Comandos = {ActualizarCommand}
        ConstructorNodos = Function(node) DirectCast(node, Nodo)
        ObtenedorHijos = Function(o) {New NodoCarpetaArchivos(pyto, pyto.Carpeta)}
    End Sub

    ''' <summary>
    ''' The rebuild drops the folder nodes shown in the tree, so they stop listening to the project.
    ''' </summary>
    Public Overrides Sub Actualizar()
        ' Detach the folder nodes held in the tree view's node list before the base rebuild
        ' replaces them. Otherwise they would keep handling project events.
        NodoCarpetaArchivos.DetachFromProject(Me.TreeView.SubNodos)
        MyBase.Actualizar()
    End Sub

End Class

Public Class NodoCarpetaArchivos : Inherits NodoCarpeta

    Private ReadOnly Directory As DirectoryInfo

    ''' <summary>
    ''' This field is declared WithEvents, so assigning Nothing here also unhooks the
    ''' ProjectFilesChanged handler.
    ''' </summary>
    Private WithEvents Project As Proyecto

    Private ReadOnly ManageAuthorizationsCommand As Comando = New Comando(Literals.ManageAuthorizations, AddressOf ManageAuthorizations) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/key1.png")}

    Private ReadOnly OpenWithTextEditorCommand As Comando = New Comando(Literals.OpenInTextEditor, AddressOf OpenWithTextEditor)

    Public Sub New(pyto As Proyecto, d As DirectoryInfo)
        Project = pyto
        Directory = d
        Texto = d.Name
        Comandos = Directory.Commands(pyto).Concat({OpenWithTextEditorCommand, ManageAuthorizationsCommand, ActualizarCommand})
        ConstructorNodos = Function(nodo) DirectCast(nodo, Nodo)
        ObtenedorHijos = Function(f) Contenido()
        ' Only the node for the project's own folder expands by itself.
        AutoExpandir = d.EsIgualA(pyto.Carpeta)
    End Sub

    ''' <summary>
    ''' The rebuild drops every node below this one, so the folder nodes among them stop listening
    ''' to the project.
    ''' </summary>
    Public Overrides Sub Actualizar()
        DetachFromProject(Me.SubNodos)
        MyBase.Actualizar()
    End Sub

    ''' <summary>
    ''' Folder nodes that leave the tree, and the folder nodes below them, no longer receive the
    ''' project's file changes.
    ''' </summary>
    Friend Shared Sub DetachFromProject(nodos As IEnumerable(Of Nodo))
        ' Only folder nodes are visited and recursed into, because file nodes hold no project
        ' subscription.
        For Each n In nodos.OfType(Of NodoCarpetaArchivos)
            n.Project = Nothing
            DetachFromProject(n.SubNodos)
        Next
    End Sub

    Private Sub Project_ProjectFilesChanged(sender As Object, e As EventArgs) Handles Project.ProjectFilesChanged
        ' A folder that is already gone is left for its parent to remove. Dispatcher.Invoke runs
        ' the refresh synchronously on the node's UI thread.
        If Directory.ExistsNow Then
            Dispatcher.Invoke(Sub() ActualizaNodosSiToca())
        End If
    End Sub

    Public Sub ActualizaNodosSiToca()
        ' If the children were never loaded, there is nothing to prune, and they will be read
        ' fresh when loaded.
        If Not PendienteCargarHijos Then
            For Each node In Me.SubNodos()
                If TypeOf node Is NodoArchivo Then
                    Dim n As NodoArchivo = node
                    n.DeleteNodeIfNotExists()
                ElseIf TypeOf node Is NodoCarpetaArchivos Then
                    Dim n As NodoCarpetaArchivos = node
                    n.DeleteNodeIfNotExists()
                End If
            Next
            ' Example: the node shows 3 children, but the disk now has 2 visible subfolders and 2
            ' visible files, so 3 <> 4 and the node is rebuilt. Hidden entries are left out of
            ' both counts.
            If Me.SubNodos.Count <> Subdirectories.Count + Files().Count Then
                Actualizar()
            End If
        End If
    End Sub

    Public Sub DeleteNodeIfNotExists()
        If Not Directory.ExistsNow Then
            RemoveNode()
            ' Removing the node alone would leave it, and any folder nodes below it, subscribed to
            ' the project.
            DetachFromProject({Me})
        End If
    End Sub

    Private Sub ManageAuthorizations()
        PanelManageDirectoryLocationFullTreeAuthorizations.Show(Directory.ToDirectoryLocation, New ActiveDirectoryUserAuthorizationsManager)
    End Sub

    Private Sub OpenWithTextEditor()
        Directory.OpenWithTextEditor()
    End Sub

    ''' <summary>
    ''' Each call creates new nodes: folders first, then files, in the order the directory returns
    ''' them.
    ''' </summary>
    Public Iterator Function Contenido() As IEnumerable(Of Nodo)
        For Each d In Subdirectories()
            Yield New NodoCarpetaArchivos(Project, d)
        Next
        For Each fi In Files()
            Yield New NodoArchivo(Project, fi)
        Next
    End Function

    Private Iterator Function Subdirectories() As IEnumerable(Of DirectoryInfo)
        For Each d In Directory.GetDirectories()
            If Not d.Hidden Then
                Yield d
            End If
        Next
    End Function

    Private Iterator Function Files() As IEnumerable(Of FileInfo)
        For Each fi In Directory.GetFiles()
            If Not fi.Hidden Then
                Yield fi
            End If
        Next
    End Function

End Class

Public Class NodoArchivo : Inherits Nodo

    Protected ReadOnly Project As Proyecto
    Protected ReadOnly FileInfo As FileInfo

    Private WithEvents _SydadexFile As SydadexFile
    ''' <summary>
    ''' Assigning the WithEvents field moves the Deleted and Excluded handlers to the new file, and
    ''' then the node's appearance is recomputed.
    ''' </summary>
    Public Property SydadexFile As SydadexFile
        Get
            Return _SydadexFile
        End Get
        Set(value As SydadexFile)
            _SydadexFile = value
            OnSydadexFileStateChanged()
        End Set
    End Property

    Private Sub OnSydadexFileStateChanged()
        ' A file that is untracked or excluded shows in normal weight with its file icon. A
        ' tracked file shows in semibold with the project file's icon.
        If SydadexFile Is Nothing OrElse SydadexFile.IsExcluded Then
            FontWeight = FontWeights.Normal
            Icono = FileInfo.Icono
        Else
            FontWeight = FontWeights.SemiBold
            Icono = SydadexFile.Icon
        End If
        Comandos = FileCommands()
    End Sub

    Protected ReadOnly OpenCommand As Comando = New Comando(Literals.Open, AddressOf Modificar)

    Private ReadOnly OpenWithTextEditorCommand As Comando = New Comando(Literals.OpenInTextEditor, AddressOf OpenWithTextEditor)

    Public Sub New(pyto As Proyecto, fi As FileInfo)
        Project = pyto
        FileInfo = fi
        Texto = fi.Name
        Comandos = {OpenCommand, OpenWithTextEditorCommand, ActualizarCommand}
        ComandoDobleClick = OpenCommand
        ' The node links to the first project file that is the same file on disk, or to Nothing if
        ' none matches.
        SydadexFile = Project.SydadexFiles.Where(Function(f) f.FileInfo.IsSameFile(FileInfo)).FirstOrDefault
        ObtenedorAvisos = Function(o) Warnings()
    End Sub

    Private Sub Modificar()
        ExtensionesDeTabla.AbrirEnEditor(Me, FileInfo)
    End Sub

    Private Sub OpenWithTextEditor()
        FileInfo.OpenWithTextEditor()
    End Sub

    Public Sub DeleteFileInfo()
        ' Confirmation is asked only if the file exists. A delete failure is shown to the user
        ' instead of being thrown.
        If FileInfo.ExistsNow AndAlso Question({Literals.AskEnsureWantDeleteTheFile,
                                                FileInfo.FullName}) Then
            Try
                FileInfo.Delete()
            Catch ex As Exception
                Box(ex)
            End Try
        End If
        ' This runs in every case, so the node is removed exactly when the file is gone: after a
        ' successful delete, or because the file had already vanished.
        DeleteNodeIfNotExists()
    End Sub

    Public Sub DeleteNodeIfNotExists()
        If Not FileInfo.ExistsNow Then
            RemoveNode()
        End If
    End Sub

    Public Sub IncludeToProject()
        ' Going through the property setter refreshes the weight, icon and commands for the newly
        ' included file.
        SydadexFile = Project.IncludeFile(FileInfo)
    End Sub

    Private Sub _SydadexFile_Deleted(sender As Object, e As EventArgs) Handles _SydadexFile.Deleted
        RemoveNode()
    End Sub

    Private Sub _SydadexFile_Excluded(sender As Object, e As EventArgs) Handles _SydadexFile.Excluded
        OnSydadexFileStateChanged()
    End Sub

    Public Iterator Function Warnings() As IEnumerable(Of Aviso)
        If SydadexFile IsNot Nothing AndAlso SydadexFile.HasErrors Then
            Yield New Aviso(SydadexFile.Error)
        End If
    End Function

    Protected Iterator Function FileCommands() As IEnumerable(Of Comando)
        ' The null-conditional chain yields Nothing when the main view model or window is
        ' unavailable.
        Dim codeView = Me.MainViewModel()?.MainWindow?.CodeView

        If Not SydadexFile Is Nothing AndAlso Not SydadexFile.IsExcluded Then
            For Each c In SydadexFile.Commands(codeView, Project)
                Yield c
            Next
            ' A tracked, non-excluded file offers only the project file's commands; Exit Function
            ' ends the iteration here.
            Exit Function
        End If

        For Each c In FileInfo.Commands(codeView, Project)
            Yield c
        Next

        Yield New Comando(Literals.Delete, AddressOf DeleteFileInfo)

        Yield Nothing

        Yield New Comando(Literals.IncludeInTheProject, AddressOf IncludeToProject)

    End Function

End Class
End Namespace

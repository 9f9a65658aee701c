' Tree node for one file or folder entry of an AccessiblePath below a root directory, shown with
' an icon and a delete command. Child nodes are built on demand from the entry's SubParts through
' ObtenedorHijos and ConstructorNodos. Every node of a subtree therefore shares the same root
' directory and extension filter. Deleting removes the location on disk, then refreshes the parent
' node so the tree shows the change.
Imports System.IO
Imports Microsoft.Win32
Imports ValmeZo
Imports Crono.Sql
Imports ValmeZo.Language
Imports System.Drawing

Public Class NodeAccessiblePath
    Inherits Nodo

#Region "Properties"

    Public Property AccessiblePath As AccessiblePath
    Public ReadOnly Property RootDirectory As Common.IDirectoryLocation
    Public ReadOnly Property ParentAccessiblePath As AccessiblePath
        Get
            ' Gives Nothing unless the parent node is a NodeServerAccessiblePath.
            Return TryCast(Me.NodoPadre, NodeServerAccessiblePath)?.AccessiblePath
        End Get
    End Property
    Public ReadOnly Property FullPath As String
        Get
            Return Me.AccessiblePath.FullPath()
        End Get
    End Property

    Public ReadOnly Property Location As Common.ILocation
    Protected ReadOnly AllowedExtensions As IEnumerable(Of Common.FileExtensions)

    Protected ReadOnly DeleteCommand As Comando

#End Region

#Region "Constructors"

    Public Sub New(part As AccessiblePath, rootDirectory As Common.IDirectoryLocation, allowedExtensions As IEnumerable(Of FileExtensions))
        Me.DeleteCommand = New Comando(Literals.Delete, AddressOf Delete, Nothing) With {
            .Icono = Recursos.BitmapImage("/Resources/img/32x32/delete2.png")
        }
        Me.RootDirectory = rootDirectory
        Me.AccessiblePath = part
        Me.AllowedExtensions = allowedExtensions

        If part.Path.IsNotNullOrEmpty Then
            ' An empty path marks the top of the tree and is shown as a slash.
            MyBase.Texto = part.Path.QuitarNomenclaturaDeOrden
        Else
            MyBase.Texto = "/"
        End If

        MyBase.AutoLeerHijos = part.IsFile
        MyBase.Comandos = {Me.DeleteCommand}

        If part.IsFile Then
            ' A file takes the image produced for the same name in the temporary directory, or the
            ' plain document icon when that gives Nothing.
            Me.Icono = Sql.ExtensionesDeObject_Sql.IfIsNull(TempDirectory.Combine(part.Path).ToImageSource, Recursos.BitmapImage("/Resources/img/16x16/document_plain.png"))
            _Location = RootDirectory.Combine(FullPath)
        Else
            ' A folder that is not allowed only gets a faded icon; its location is built the same
            ' way.
            If part.IsAllowed Then
                Me.Icono = Recursos.BitmapImage("/Resources/img/16x16/folder_closed.png")
                _Location = RootDirectory.CombineDirectory(FullPath)
            Else
                Me.Icono = Recursos.BitmapImage("/Resources/img/16x16/folder_closed_opacity.png")
                _Location = RootDirectory.CombineDirectory(FullPath)
            End If
        End If

        MyBase.ObtenedorHijos = Function() GetChildren()
        Me.ConstructorNodos = Function(subPart) New NodeAccessiblePath(subPart, rootDirectory, allowedExtensions)
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Gets if the path must be showed
    ''' </summary>
    Public Overridable Function ShowPath(ap As AccessiblePath) As Boolean
        ' Folders are always shown. A file is shown when there is no filter, when the filter holds
        ' All, or when it holds the file's extension; a filter with only one extension hides files
        ' of every other extension.
        Return ap.IsFile = False OrElse AllowedExtensions.IsNullOrEmpty OrElse AllowedExtensions.Contains(FileExtensions.All) OrElse AllowedExtensions.Contains(ap.Path.GetFileExtensionFromFileName)
    End Function

    Private Sub Delete()
        If UserInteraction.Question(String.Format(Literals.AskDeleteParameterBetweenQuotes, Me.FullPath)) Then
            Me.Location.Delete()
            Me.UpdateParentNode()
            ' Derived nodes react through OnLocationDeleted after the parent refresh and before
            ' the success message.
            Me.OnLocationDeleted()
            UserInteraction.Box(String.Format(Literals.ParameterBetweenQuotesDeletesSuccessfully, Me.FullPath))
        End If
    End Sub

    Protected Overridable Sub OnLocationDeleted()

    End Sub

    Private Sub UpdateParentNode()
        If TypeOf Me.NodoPadre Is NodeAccessiblePath Then
            With Sql.ExtensionesDeObject_Sql.Cast(Of NodeAccessiblePath)(Me.NodoPadre)
                ' Regenerates the parent's listing from disk and replaces its SubParts before
                ' Actualizar, because that parent builds children from the stored list rather than
                ' from disk.
                Dim ap = Sql.ExtensionesDeObject_Sql.Cast(Of Common.IDirectoryLocation)(.Location).GenerateAccessiblePath()

                .AccessiblePath.SubParts = ap.SubParts

                .Actualizar()
            End With
        ElseIf TypeOf MyBase.NodoPadre Is NodeDirectoryLocation Then
            With Sql.ExtensionesDeObject_Sql.Cast(Of NodeDirectoryLocation)(Me.NodoPadre)
                ' A directory root node rebuilds its children from disk on refresh, so Actualizar
                ' alone is enough.
                .Actualizar()
            End With
        End If
    End Sub

    Private Function GetChildren() As IEnumerable(Of Object)
        ' EmptyIfNull makes an entry without SubParts yield no children.
        Return Me.AccessiblePath.SubParts.EmptyIfNull.Where(Function(ap) Me.ShowPath(ap))
    End Function

#End Region

End Class

' Root tree node for a directory. It has only a refresh command and refuses drops. Each time its
' children are read, it regenerates the directory listing from disk and wraps each shown entry in
' a NodeAccessiblePath that shares the same directory and extension filter.
Imports ValmeZo
Imports Crono.Sql

Public Class NodeDirectoryLocation
    Inherits Nodo

    Public ReadOnly DirectoryLocation As Common.IDirectoryLocation
    Private ReadOnly AllowedExtensions As IEnumerable(Of FileExtensions)

    Public Sub New(carpeta As Common.IDirectoryLocation, allowedExtensions As IEnumerable(Of FileExtensions))
        MyBase.Dropable = False
        Me.DirectoryLocation = carpeta
        Me.AllowedExtensions = allowedExtensions
        MyBase.Icono = Recursos.BitmapImage("/Resources/img/16x16/folder_closed.png")
        MyBase.Texto = carpeta.Name()
        MyBase.ConstructorNodos = Function(o) New NodeAccessiblePath(o, carpeta, allowedExtensions)
        MyBase.ObtenedorHijos = Function() ChildrenGetter()

        MyBase.Comandos = {MyBase.ActualizarCommand}
    End Sub

    Public Overridable Function ChildrenGetter() As IEnumerable(Of Object)
        Dim ap As AccessiblePath = DirectoryLocation.GenerateAccessiblePath()
        ' Folders come first in listing order, then files sorted by the default extension of their
        ' extension. OrderBy is stable, so files with equal keys keep listing order.
        Dim directories As IEnumerable(Of Object) = ap.SubParts.
            Where(Function(path) path.IsFile = False AndAlso ShowPath(path)).
            Select(Function(path) CObj(path))
        Dim subParts As IEnumerable(Of Object) = ap.SubParts.
            Where(Function(fi) fi.IsFile AndAlso ShowPath(fi)).
            OrderBy(Function(fi) fi.Path.GetFileExtensionFromFileName.DefaultExtension()).
            Select(Function(fi) CObj(fi))
        Return directories.Concat(subParts).ToList
    End Function

    Public Overridable Function ShowPath(path As AccessiblePath) As Boolean
        ' Same filter rule as NodeAccessiblePath.ShowPath: folders always pass, and files pass
        ' with no filter, with All, or with their own extension.
        Return path.IsFile = False OrElse AllowedExtensions.IsNullOrEmpty OrElse AllowedExtensions.Contains(FileExtensions.All) OrElse AllowedExtensions.Contains(path.Path.GetFileExtensionFromFileName)
    End Function

End Class

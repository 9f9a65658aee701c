' Shows a server folder's accessible paths as a tree that can hide directories holding nothing
' visible. The root and every nested node apply the same ShowPath rule, so a directory's
' visibility depends on what its descendants would show.
Imports ValmeZo
Imports Crono.Sql

Public Class NodeServerAccessiblePaths
  Inherits NodeDirectoryLocation

  Private ReadOnly HideEmptyDirectories As Boolean

  ''' <summary>
  ''' The root of the paths of a server folder; its folders and files are server paths too, so
  ''' the empty-directory filter applies at every depth.
  ''' </summary>
  Public Sub New(carpeta As Common.IDirectoryLocation, allowedExtensions As IEnumerable(Of FileExtensions), hideEmptyDirectories As Boolean)
    MyBase.New(carpeta, allowedExtensions)
    Me.HideEmptyDirectories = hideEmptyDirectories
    MyBase.ConstructorNodos = Function(o) New NodeServerAccessiblePath(o, carpeta, allowedExtensions, hideEmptyDirectories)
  End Sub

  Public Overrides Function ShowPath(ap As AccessiblePath) As Boolean

    ' Files keep the base rule; only directories are filtered here.
    If ap.IsFile Then Return MyBase.ShowPath(ap)

    ' A directory is shown when filtering is off, or when at least one sub-part passes ShowPath
    ' recursively. A folder whose only child is an empty folder is hidden, since the inner folder
    ' has no sub-parts.
    Return Not HideEmptyDirectories OrElse (ap.SubParts.IsNotNullOrEmpty AndAlso ap.SubParts.Any(Function(subPart) ShowPath(subPart)))

  End Function

End Class

Friend Class NodeServerAccessiblePath
  Inherits NodeAccessiblePath

  Private ReadOnly HideEmptyDirectories As Boolean

  Public Sub New(part As AccessiblePath, rootDirectory As Common.IDirectoryLocation, allowedExtensions As IEnumerable(Of FileExtensions), hideEmptyDirectories As Boolean)
    MyBase.New(part, rootDirectory, allowedExtensions)
    Me.HideEmptyDirectories = hideEmptyDirectories
    Me.ConstructorNodos = Function(subPart) New NodeServerAccessiblePath(subPart, rootDirectory, allowedExtensions, hideEmptyDirectories)
  End Sub

  Public Overrides Function ShowPath(ap As AccessiblePath) As Boolean

    If ap.IsFile Then Return MyBase.ShowPath(ap)

    Return Not HideEmptyDirectories OrElse (ap.SubParts.IsNotNullOrEmpty AndAlso ap.SubParts.Any(Function(subPart) ShowPath(subPart)))

  End Function

End Class

Imports ValmeZo
Imports Crono.Sql

Public Class NodeServerAccessiblePaths
  Inherits NodeDirectoryLocation

  Private ReadOnly HideEmptyDirectories As Boolean

  Public Overrides Function ShowPath(ap As AccessiblePath) As Boolean

    ' Files are judged by the base class. Only directories are filtered here.
    If ap.IsFile Then Return MyBase.ShowPath(ap)

    ' When hiding is on, a directory shows only if some sub part would show, checked
    ' recursively. A directory with no sub parts is hidden, and so is one whose only sub part is
    ' an empty directory.
    Return Not HideEmptyDirectories OrElse (ap.SubParts.IsNotNullOrEmpty AndAlso ap.SubParts.Any(Function(subPart) ShowPath(subPart)))

  End Function

End Class

Friend Class NodeServerAccessiblePath
  Inherits NodeAccessiblePath

  Private ReadOnly HideEmptyDirectories As Boolean

  Public Overrides Function ShowPath(ap As AccessiblePath) As Boolean

    If ap.IsFile Then Return MyBase.ShowPath(ap)

    Return Not HideEmptyDirectories OrElse (ap.SubParts.IsNotNullOrEmpty AndAlso ap.SubParts.Any(Function(subPart) ShowPath(subPart)))

  End Function

End Class

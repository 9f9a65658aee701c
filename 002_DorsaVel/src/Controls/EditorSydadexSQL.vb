Namespace Controls
  ''' <summary>
  ''' The SydadexSQL editor under its current name: the same control as <see cref="EditorCronoSQL"/>,
  ''' so views naming either one get the same editor and casts to both names work.
  ''' </summary>
  Public Class EditorSydadexSQL
    Inherits EditorCronoSQL
  End Class
End Namespace

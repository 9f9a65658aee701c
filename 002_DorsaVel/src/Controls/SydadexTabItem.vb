Namespace Controls
''' <summary>
''' The document tab under its current name: the same tab as <see cref="CronoTabItem"/>, so tabs
''' deriving from either name share its header template and casts to both names work.
''' </summary>
Public Class SydadexTabItem
    Inherits CronoTabItem
End Class
End Namespace

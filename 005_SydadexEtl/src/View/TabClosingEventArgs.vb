' Carries the close mode to PreviewClosing handlers; setting Cancel to True keeps the tab open.
Imports Sydadex.Etl.ViewModels

Namespace View
Public Class TabClosingEventArgs
    Inherits EventArgs
    Public Property CloseMode As TabCloseMode
    Public Property Cancel As Boolean
End Class
End Namespace

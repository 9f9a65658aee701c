' Declares a panel exposing AbrirRecienteCommand, and a generic variant adding a read-only
' recent-file collection of T.
Imports ValmeZo

Namespace Controls

    Public Interface IPanelAbrir
        Property AbrirRecienteCommand As Comando
    End Interface

    Public Interface IOpenPanel(Of T As RecentFile)
        Inherits IPanelAbrir

        ReadOnly Property RecentFileCollection As RecentFileCollection(Of T)

    End Interface
End Namespace

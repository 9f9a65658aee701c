' Names the views of the session-info panel, with Logs as its only member.
Namespace Paneles
    Public Enum PanelSessionInfoViews
        Logs
    End Enum

End Namespace

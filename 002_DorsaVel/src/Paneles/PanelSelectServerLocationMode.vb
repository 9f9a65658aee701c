' Two server-location modes, Save and Open, numbered 0 and 1.
Namespace Paneles
    Public Enum PanelSelectServerLocationMode
        Save
        Open
    End Enum
End Namespace

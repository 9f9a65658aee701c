' Six global options views, numbered 0 to 5 in declared order.
Namespace Paneles
    Public Enum PanelGlobalOptionsViews

        Language
        RegisteredServers
        Connections
        Updates
        Environment
        Cubes

    End Enum
End Namespace

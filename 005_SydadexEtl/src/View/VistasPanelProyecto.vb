' Tabs of the project panel, from general settings to the main ribbon button views.
Namespace View
Public Enum VistasPanelProyecto
    General
    EtlOptions
    DataSources
    Catalogs
    MainRibonBotonViews
End Enum
End Namespace

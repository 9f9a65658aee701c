' Two emergency start views, numbered 0 and 1 in declared order.
Namespace Paneles
Public Enum PanelEmergencyStartViews
    Updates
    InstalledVersions
End Enum
End Namespace

' Two project-property views, numbered 0 and 1 in declared order.
Namespace Paneles
    Public Enum PanelCalendasProjectPropertiesViews

        Project
        Followers

    End Enum
End Namespace

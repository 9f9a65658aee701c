' Three log views, numbered 0 to 2 in declared order.
Namespace Paneles
    Public Enum PanelActionLogViews

        Messages
        SydadexSql
        Sql

    End Enum
End Namespace

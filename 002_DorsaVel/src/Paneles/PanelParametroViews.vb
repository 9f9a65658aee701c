' Three parameter views, numbered 0 to 2 in declared order.
Namespace Paneles
    Public Enum PanelParametroViews

        Constant
        Expression
        BusinessItem

    End Enum
End Namespace

' Three node display modes, numbered 0, 1 and 2 in declared order.
Namespace Controls
    Public Enum InstanceNodeDisplayModes
        AllProperties
        OnlyContentProperty
        AllButContentProperty
    End Enum
End Namespace

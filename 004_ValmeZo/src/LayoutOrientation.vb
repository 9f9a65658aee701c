''' <summary>
''' Four layout modes, where Terminal takes the value 3 implicitly after Tabbed.
''' </summary>
Public Enum LayoutOrientation
    Horitzontal = 0
    Vertical = 1
    Tabbed = 2
    [Terminal]
End Enum

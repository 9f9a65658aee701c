Namespace Global.Sydadex.Sql
''' <summary>
''' Order in which properties are written: properties whose type (or item type) has a lower value
''' come first, so that what others refer to (tables before joins, fields before filters) is read
''' first.
''' </summary>
Public Enum SerializationPriorities
    P1_Crucial = 0
    VeryHigh = 10
    High = 20
    FieldsFirst = 25
    Medium = 30
    Level4 = 40
    [Default] = 50
    Custom = 55
    Low = 60
    FilterMulticondition = 65
    ActionsAndFunctions = 70
    Lowest = 100
End Enum
End Namespace

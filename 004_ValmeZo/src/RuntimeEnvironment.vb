''' <summary>
''' Runtime environments, where Production is zero and therefore the default of an unset value.
''' </summary>
Public Enum RuntimeEnvironment
    [Production]
    Test
    Development
End Enum

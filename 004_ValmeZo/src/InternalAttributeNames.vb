''' <summary>
''' Names of internal attributes; KnockoutJS carries a description marked as non-translatable.
''' </summary>
Public Enum InternalAttributeNames
    ComponentName
    <NonTranslatableDescription("knockoutjs")> KnockoutJS
End Enum

Public Enum ReleaseMode
    <NonTranslatableDescription("Development")>
    None

    <NonTranslatableDescription("Standard Release")>
    Squirrel

    <NonTranslatableDescription("MSI Release")>
    MSI

    <NonTranslatableDescription("Nuget Release (for web apps)")>
    WebNuget

    <NonTranslatableDescription("Nuget Release")>
    Nuget

    ''' <summary>
    ''' Historic is the only member with no NonTranslatableDescription.
    ''' </summary>
    Historic

End Enum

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

    ''' <summary>
    ''' A NuGet package uploaded to the updates location as a Sydadex package.
    ''' </summary>
    <NonTranslatableDescription("Sydadex Package")>
    SydadexPackage

    ''' <summary>
    ''' A NuGet package of an executable installed as a dotnet tool.
    ''' </summary>
    <NonTranslatableDescription("Dotnet Tool")>
    Tool

End Enum

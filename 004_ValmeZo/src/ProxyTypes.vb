' Proxy settings, each with a translated description, where Auto is zero, so it is the default of
' an unset value.
Imports ValmeZo.Language
Imports Sydadex.Sql

Public Enum ProxyTypes
    <DescriptionAttribute(GetType(Literals), "AutomaticDetection")>
    Auto
    <DescriptionAttribute(GetType(Literals), "WithoutProxy")>
    None
    <DescriptionAttribute(GetType(Literals), "WithProxy")>
    Proxy
End Enum

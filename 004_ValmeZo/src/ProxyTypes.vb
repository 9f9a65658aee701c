Imports ValmeZo.Language
Imports Sydadex.Sql

Public Enum ProxyTypes
    ''' <summary>
    ''' Auto is 0, so an unset setting means automatic detection.
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "AutomaticDetection")>
    Auto
    ''' <summary>
    ''' The proxy the system is configured with (automatic detection); same description as Auto.
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "AutomaticDetection")>
    SystemDefault = Auto
    <DescriptionAttribute(GetType(Literals), "WithoutProxy")>
    None
    ''' <summary>
    ''' The same as None (its Spanish name).
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "WithoutProxy")>
    SinProxy = None
    <DescriptionAttribute(GetType(Literals), "WithProxy")>
    Proxy
End Enum

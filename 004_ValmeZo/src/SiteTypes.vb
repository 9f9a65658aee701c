Imports ValmeZo.Language
Imports Sydadex.Sql

Public Enum SiteTypes
    <DescriptionAttribute(GetType(Literals), "SydadexAnalysisServer")>
    SydadexAnalysisServer
    ''' <summary>
    ''' The description key marks this site type as discontinued, yet the member still exists.
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "SydadexXmlSiteParenthesesDiscontinued")>
    SydadexXmlSite
    <DescriptionAttribute(GetType(Literals), "SydadexWebServer")>
    SydadexWeb
    ''' <summary>
    ''' JsonApi takes its description from the SydadexApiServer key.
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "SydadexApiServer")>
    JsonApi
End Enum

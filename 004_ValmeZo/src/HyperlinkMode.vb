Imports Sydadex.Sql

Public Enum HyperlinkMode

    <Description(GetType(Language.Literals), "OpenBrowser")>
    Browser
    ''' <summary>
    ''' Bracketed because Get is a Visual Basic keyword.
    ''' </summary>
    <Description(GetType(Language.Literals), "GetCall")>
    [GET]
    <Description(GetType(Language.Literals), "PostCall")>
    POST
    ''' <summary>
    ''' No hyperlink: a column without a business item has none.
    ''' </summary>
    <Description(GetType(Language.Literals), "None")>
    None

End Enum

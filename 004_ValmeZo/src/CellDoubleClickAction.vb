' Choices for what a cell double-click does, each with a Language.Literals text key; None, value
' 0, does nothing, and the others show the text or open it.
Imports Sydadex.Sql

Public Enum CellDoubleClickAction
    <Description(GetType(Language.Literals), "DoNothing")>
    None
    <Description(GetType(Language.Literals), "ShowTheTextInSeparateWindow")>
    ShowText
    <Description(GetType(Language.Literals), "OpenAsHtml")>
    OpenHtml
    <Description(GetType(Language.Literals), "OpenAsMarkdown")>
    OpenMarkdown
    <Description(GetType(Language.Literals), "OpenInTextEditor")>
    OpenWithTextEditor
End Enum

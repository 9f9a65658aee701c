' Alignment choices, each with a Language.Literals text key; Auto is value 0, so it is the
' default.
Imports Sydadex.Sql

Public Enum Alignment
    <Description(GetType(Language.Literals), "Automatic")>
    Auto
    <Description(GetType(Language.Literals), "Left")>
    Left
    <Description(GetType(Language.Literals), "Centered")>
    Center
    <Description(GetType(Language.Literals), "Right")>
    Right
End Enum

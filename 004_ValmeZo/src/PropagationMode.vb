' Ways a selection propagates across panels, each described by a translated Literals key, with
' Default as the zero value.
Imports ValmeZo.Language
Imports Sydadex.Sql

Public Enum PropagationMode
    <DescriptionAttribute(GetType(Literals), "DefaultValue")>
    [Default]

    <DescriptionAttribute(GetType(Literals), "WithoutPropagation")>
    None

    <DescriptionAttribute(GetType(Literals), "FromLeftToRight")>
    LeftToRight

    <DescriptionAttribute(GetType(Literals), "PropagationToAllPanels")>
    Full
End Enum

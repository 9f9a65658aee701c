' Common attribute names; only Id carries a description, the lower-case text "id".
Imports Sydadex.Sql

Public Enum CommonAttributeNames
    <NonTranslatableDescription("id")>
    Id
    Text
    Value
    Format
    IsTargetForAttributes
    IsSearchable
    BindValue
    BindText
    Type
End Enum

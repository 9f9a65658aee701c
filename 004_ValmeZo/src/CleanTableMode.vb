' Ways to clear a table, each naming its SQL command text; None has no text.
Imports Sydadex.Sql

Public Enum CleanTableMode
    None
    <NonTranslatableDescription("DELETE")>
    Delete
    <NonTranslatableDescription("TRUNCATE")>
    Truncate
    <NonTranslatableDescription("DROP TABLE IF EXISTS")>
    Drop
End Enum

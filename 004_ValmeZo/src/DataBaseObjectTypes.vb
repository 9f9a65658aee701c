' Database or schema, each with its SQL keyword in upper case.
Imports Sydadex.Sql

Public Enum DataBaseObjectTypes
    <NonTranslatableDescription("DATABASE")>
    DataBase
    <NonTranslatableDescription("SCHEMA")>
    Schema
End Enum

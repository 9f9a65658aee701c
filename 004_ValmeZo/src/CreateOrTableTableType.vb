' Table creation strategies, each tied to SQL text such as CREATE TABLE IF NOT EXISTS.
Imports Sydadex.Sql

Public Enum CreateOrTableTableType
    <NonTranslatableDescription("CREATE OR ALTER TABLE")>
    CreateOrAlterTable
    <NonTranslatableDescription("CREATE TABLE IF NOT EXISTS")>
    CreateIfNotExists
    <NonTranslatableDescription("ALTER TABLE")>
    AlterTable
End Enum

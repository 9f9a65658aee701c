' Lists the kinds of .NET project, each with an untranslated description.
Imports ValmeZo

Public Enum ProjectType

    <NonTranslatableDescription("???")> None
    <NonTranslatableDescription("Net Framework")> NetFramework
    <NonTranslatableDescription("Net Core")> NetCore
    <NonTranslatableDescription("Net Standard")> NetStandard
End Enum

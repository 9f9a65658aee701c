' Action result enums: the data type, a Done or Info outcome, and the run status.
Imports Sydadex.Sql

Public Enum ActionResultDataType
    None
    Table
    HTML
    Excel
End Enum

Public Enum ActionResultType
    Done
    Info
End Enum

Public Enum ActionStatus
    Waiting
    Executing
    Correct
    [Error]
End Enum

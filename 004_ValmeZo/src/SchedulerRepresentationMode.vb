' Scheduler entries shown either by one date or by a start and an end.
Imports ValmeZo.Language
Imports Sydadex.Sql

Public Enum SchedulerRepresentationMode

    <DescriptionAttribute(GetType(Literals), "SingleDate")>
    SingleDate

    <DescriptionAttribute(GetType(Literals), "StartAndEnd")>
    StartEnd
End Enum

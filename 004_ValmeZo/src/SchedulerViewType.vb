' Scheduler views, each described by a Literals key. FullWeek reads the CompleteWeek key, and
' WorkWeek reads Workweek, so member and key names differ.
Imports ValmeZo.Language
Imports Sydadex.Sql

Public Enum SchedulerViewType
    <DescriptionAttribute(GetType(Literals), "Day")>
    Day
    <DescriptionAttribute(GetType(Literals), "Week")>
    Week
    <DescriptionAttribute(GetType(Literals), "Month")>
    Month
    <DescriptionAttribute(GetType(Literals), "Workweek")>
    WorkWeek
    <DescriptionAttribute(GetType(Literals), "Timeline")>
    Timeline
    <DescriptionAttribute(GetType(Literals), "CompleteWeek")>
    FullWeek
End Enum

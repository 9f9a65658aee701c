''' <summary>
''' Three ways to show procedures: as a plain list, as the call flow of the main procedures, or as
''' project files.
''' </summary>
Public Enum ProceduresViewMode
    <Sql.Description(GetType(Common.Language.Literals), "ShowProcedureList")>
    ProcedureList

    <Sql.Description(GetType(Common.Language.Literals), "ShowCallFlowOfTheMainProcedures")>
    Workflow

    <Sql.Description(GetType(Common.Language.Literals), "ShowProjectFiles")>
    FileList

End Enum

Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' What a workflow node runs: its children in series or in parallel, a table's load, a
    ''' file, a procedure (package) ...
    ''' </summary>
    Public Enum WorkflowType
        Serie = 0
        Paralell = 1
        ParalellBranch = 2
        ExecuteTable = 3
        ExecuteFile = 4
        Paquete = 5
        Source = 6
        Release = 7
        Trabajo = 8
        CallAction = 9
        BulkTable = 10
    End Enum
End Namespace

' Run states with icons: each state except None names an Images24 icon, and all except Waiting
' also name an Images16 one. None is set to -1, so an unset value 0 means Waiting, not None.
Imports ValmeZo.Language
Imports Sydadex.Resources.Literals

Public Enum ExecutionStatus
    <Image(Images24.Clock)>
    Waiting
    <Image(Images16.Loading, Images24.Loading)>
    Executing
    <Image(Images16.Check, Images24.Check)>
    Correct
    <Image(Images16.RedLoading, Images24.RedLoading)>
    Cancelling
    <Image(Images16.Delete, Images24.Delete)>
    [Error]
    ''' <summary>
    ''' Nothing run yet.
    ''' </summary>
    None = -1
End Enum

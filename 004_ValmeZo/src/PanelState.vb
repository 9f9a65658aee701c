''' <summary>
''' Panel states, where Undefined is the zero default of any unset value.
''' </summary>
Public Enum PanelState
    Undefined
    Pending
    PendingSelection
    Executing
    Updated
    UpdatedWithErrors
End Enum

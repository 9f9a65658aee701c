''' <summary>
''' An ISaveable with its own save routine and a CanSave check.
''' </summary>
Public Interface ICustomSaveable
    Inherits ISaveable

    Function CanSave() As Boolean
    Sub CustomSave()
End Interface

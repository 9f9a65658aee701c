Public Interface ISaveable
    Function FileContent() As String
    Sub OnBeforeSave()
    Sub OnAfterSave()
End Interface

Public Interface ISaveableAs
    Inherits ISaveable
    ReadOnly Property DefaultFileName As String
    Sub OnBeforeSaveAs()
End Interface

''' <summary>
''' ReadLocation is typed as readable only, so it offers no write.
''' </summary>
Public Interface ISaveableWithoutSaveLocation
    Inherits ISaveable
    ReadOnly Property ReadLocation As IReadableFileLocation
End Interface

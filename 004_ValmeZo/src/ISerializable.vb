Public Interface ISaveable
    Function FileContent() As String
    Sub OnBeforeSave()
    Sub OnAfterSave()
    ''' <summary>
    ''' Where the object is saved; Nothing while it has never been saved.
    ''' </summary>
    ReadOnly Property SaveLocation As IFileLocation
End Interface

Public Interface ISaveableAs
    Inherits ISaveable
    ReadOnly Property DefaultFileName As String
    ''' <summary>
    ''' The kind of file the object is saved as, offered by the save dialogs.
    ''' </summary>
    ReadOnly Property FileExtension As FileExtensions
    ''' <summary>
    ''' Raised when the object gets another save location.
    ''' </summary>
    Event LocationChanged As EventHandler
    Sub OnBeforeSaveAs()
    ''' <summary>
    ''' Where the object is saved, set when it is saved under another name.
    ''' </summary>
    Shadows Property SaveLocation As IFileLocation
End Interface

''' <summary>
''' ReadLocation is typed as readable only, so it offers no write.
''' </summary>
Public Interface ISaveableWithoutSaveLocation
    Inherits ISaveable
    ReadOnly Property ReadLocation As IReadableFileLocation
End Interface

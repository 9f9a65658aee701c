Public Interface ILocation
    ''' <summary>
    ''' Where it is, as text: a full path or an address.
    ''' </summary>
    ReadOnly Property Localizator As String
    Function Exists() As Boolean
    Sub Delete()
    Function ParentDirectory() As IDirectoryLocation
End Interface

''' <summary>
''' Adds writing to IReadableFileLocation; code that only reads can take the readable interface.
''' </summary>
Public Interface IFileLocation
    Inherits IReadableFileLocation
    Sub WriteBytes(bytes As Byte())
    Sub UpdateReadOnlyState()
End Interface

Public Interface IReadableFileLocation
    Inherits ILocation
    ''' <summary>
    ''' The name of the file (without its directory).
    ''' </summary>
    ReadOnly Property FileName As String
    Function ReadAllBytes() As Byte()
End Interface

Public Interface IRelativePathLocation
    Inherits ILocation

    Property Path As String
End Interface

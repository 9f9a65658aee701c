''' <summary>
''' Describes a storage backend that turns path strings into file and directory locations, maps a
''' location back to a path and lists its files, with explicit Credentials kept beside a
''' UseDefaultCredentials flag and a read-only DefaultCredentials.
''' </summary>
Public Interface IDrive
    <Sql.NoSerialize> ReadOnly Property UniqueName As String
    <Sql.NoSerialize> ReadOnly Property Icon16 As Images16
    <Sql.NoSerialize> ReadOnly Property Icon32 As Images32

    Property Credentials As IDriveCredentials
    Property UseDefaultCredentials As Boolean
    <Sql.NoSerialize> ReadOnly Property DefaultCredentials As IDriveCredentials

    Function CreateFileLocation(path As String) As IFileLocation
    Function CreateDirectoryLocation(path As String) As IDirectoryLocation
    Function FilePathFromLocation(location As ILocation) As String
    Function GetFiles() As IEnumerable(Of IFileLocation)
End Interface

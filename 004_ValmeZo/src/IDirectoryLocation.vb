' A directory on an IDrive: create it, combine paths into file or subdirectory locations, list
' files by pattern and SearchOption, list subdirectories, and produce an AccessiblePath.
Imports System.IO

Public Interface IDirectoryLocation
    Inherits ILocation

    ReadOnly Property DirectoryName As String
    ReadOnly Property Drive As IDrive

    Sub Create()
    Function Combine(filePath As String) As IFileLocation
    Function CombineDirectory(directoryPath As String) As IDirectoryLocation
    Function GetFiles(pattern As String, mode As SearchOption) As IEnumerable(Of IFileLocation)
    Function GetDirectories() As IEnumerable(Of IDirectoryLocation)

    Function GenerateAccessiblePath() As AccessiblePath

End Interface

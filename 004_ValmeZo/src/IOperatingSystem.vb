''' <summary>
''' Queries the host system for the MIME type of an extension, the OS name, the .NET Framework
''' version, a compatibility flag and summary text.
''' </summary>
Public Interface IOperatingSystem
    Function GetMimeType([extension] As String) As String
    ReadOnly Property FullName As String
    ReadOnly Property NetFrameworkVersion As String
    ReadOnly Property IsCompatible As Boolean
    ReadOnly Property SystemInfo As String
End Interface

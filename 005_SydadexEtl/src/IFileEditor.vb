''' <summary>
''' Gives the file an editor works on as a read-only FileInfo.
''' </summary>
Public Interface IFileEditor
    ReadOnly Property File As IO.FileInfo
End Interface

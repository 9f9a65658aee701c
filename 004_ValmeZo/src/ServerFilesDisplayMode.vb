''' <summary>
''' Server files are shown either as a flat list or as a tree.
''' </summary>
Public Enum ServerFilesDisplayMode
    List
    Tree
End Enum

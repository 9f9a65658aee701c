Namespace Global.Sydadex.Sql
''' <summary>
''' A serializer or converter that resolves relative paths: the reader sets BaseDirectory (the
''' directory of the file being read) before asking for the object.
''' </summary>
Public Interface IFileSystemSerializer
    Property BaseDirectory As GenericPathString
End Interface
End Namespace

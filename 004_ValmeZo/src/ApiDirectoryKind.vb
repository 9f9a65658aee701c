''' <summary>
''' Kinds of API directory; None is value 0 and so the default.
''' </summary>
Public Enum ApiDirectoryKind
    None
    ObjectArray
    [Object]
    Array
    Scalar
    Dictionary
End Enum

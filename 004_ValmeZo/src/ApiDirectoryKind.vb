Public Enum ApiDirectoryKind
    None
    ''' <summary>
    ''' A plain value, not a directory of items: the same kind as None.
    ''' </summary>
    NotDirectory = None
    ObjectArray
    ''' <summary>
    ''' Bracketed because Object is a Visual Basic keyword.
    ''' </summary>
    [Object]
    Array
    Scalar
    Dictionary
End Enum

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' An object whose relative paths are resolved against a base directory (the document that
    ''' holds it).
    ''' </summary>
    Public Interface IBaseDirectory

        Property BaseDirectory As GenericPathString

    End Interface

End Namespace

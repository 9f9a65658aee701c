Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Objects that finish their set-up once they have been deserialized or built.
    ''' </summary>
    Public Interface IInitialize
        Sub Initialize()
    End Interface
End Namespace

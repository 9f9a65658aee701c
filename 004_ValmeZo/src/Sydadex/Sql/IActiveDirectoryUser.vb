Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Usuario del directorio activo (FullName viene de IUser).
    ''' </summary>
    Public Interface IActiveDirectoryUser
        Inherits Global.ValmeZo.IUser

    End Interface

End Namespace

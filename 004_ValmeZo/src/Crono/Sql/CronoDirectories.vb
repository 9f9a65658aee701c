Namespace Global.Crono.Sql

    ''' <summary>
    ''' The old name of ValmeZo.SydadexDirectories: the same Shared members.
    ''' </summary>
    Public MustInherit Class CronoDirectories
        Inherits Global.ValmeZo.SydadexDirectories
    End Class

End Namespace

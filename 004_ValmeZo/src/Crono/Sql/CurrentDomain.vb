Namespace Global.Crono.Sql

    ''' <summary>
    ''' The old name of Sydadex.Sql.CurrentDomain: its Shared members are the same ones.
    ''' </summary>
    Public MustInherit Class CurrentDomain
        Inherits Sydadex.Sql.CurrentDomain
    End Class

End Namespace

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Marks a MustInherit class that only holds Shared members: it is never instantiated and the
    ''' service locator skips it when it looks for a concrete class.
    ''' </summary>
    Public Interface IStatic
    End Interface

End Namespace

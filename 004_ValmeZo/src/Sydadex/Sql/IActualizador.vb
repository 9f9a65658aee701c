Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' An object that asks whoever shows it to refresh (a query column or predicate that changed).
    ''' </summary>
    Public Interface IActualizador

        Event RequestUpdateEvent As EventHandler

    End Interface

End Namespace

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' An item guarded by its own list of permission rules.
    ''' </summary>
    Public Interface IAuthorizable

        Property Authorizations As IEnumerable(Of IAuthorization)

    End Interface

End Namespace

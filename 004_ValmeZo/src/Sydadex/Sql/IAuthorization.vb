Imports ValmeZo

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' One permission rule: the access a user or group (or "*" for everybody, "?" for anonymous
    ''' users) has on a file, folder, location, catalog or business item.
    ''' </summary>
    Public Interface IAuthorization

        Property Access As AccessType

        Property UserName As String

    End Interface

End Namespace

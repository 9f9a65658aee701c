Namespace Global.Sydadex.Sql

    Public Interface IActiveDirectoryGroup

        Property GroupType As String

        Property DistinguishedName As String

        ''' <summary>
        ''' Nombres de los grupos a los que pertenece el usuario.
        ''' </summary>
        Function FindGroupsOf(userName As String) As IEnumerable(Of String)

    End Interface

End Namespace

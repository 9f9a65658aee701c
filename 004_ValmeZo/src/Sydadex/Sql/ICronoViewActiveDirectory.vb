Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Datos del directorio activo que el lenguaje ofrece como vistas y funciones.
    ''' </summary>
    Public Interface ICronoViewActiveDirectory

        ReadOnly Property CurrentUserName As String

        ReadOnly Property Root As IActiveDirectoryGroup

        Function ActiveDirectoryUsers(groupName As String) As IEnumerable(Of IActiveDirectoryUser)

        Function ActiveDirectoryGroups(groupName As String) As IEnumerable(Of IActiveDirectoryGroup)

        Function ActiveDirectoryMyGroups() As IEnumerable(Of IActiveDirectoryGroup)

        Function ActiveDirectoryUserGroups(username As String) As IEnumerable(Of IActiveDirectoryGroup)

    End Interface

End Namespace

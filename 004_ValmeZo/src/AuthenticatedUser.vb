Imports System.IO
Imports Sydadex.Sql

''' <summary>
''' Identifica el usuario autenticado en la solicitud http o por Windows, junto con sus grupos.
''' </summary>
<SDL("AUTHENTICATED USER")>
Public Class AuthenticatedUser
    Public Const UserVariableName As String = "@USER"
    ''' <summary>
    ''' Identifica el sistema empleado para autenticar al usuario.
    ''' </summary>
    Public Property Mode As SydadexAuthenticationMode
    ''' <summary>
    ''' Nombre del usuario. Este nombre es una cadena única emitida por el sistema de autenticación. Para usuarios del sistema Windows, este nombre viene de la forma 'dominio\usuario'.
    ''' El dominio puede ser simplemente 'NombreEmpresa' si la autenticación se realiza contra el Directorio Activo de una empresa, o bien el nombre del PC si el usuario es propio del equipo
    ''' y no está en el AD.
    ''' </summary>
    Public Property Username As String

    ''' <summary>
    ''' Grupos en los que se encuentra inscrito este usuario. Los nombres son de la forma 'NombreDomino\NombreGrupo'.
    ''' </summary>
    Public Property Groups As IEnumerable(Of String)

    ''' <summary>
    ''' Dominio al que pertenece el usuario. Este nombre podría ser el dominio local gestionado por el SDL o bien el dominio de la empresa.
    ''' </summary>
    Public Property DomainName As String
    ''' <summary>
    ''' Directorio físico que identifica el proveedor de usuarios asociado a este usuario.
    ''' </summary>
    Public Property DomainPath As String

    '''<summary>
    ''' Nombre general para los usuarios del sistema que los ficheros y carpetas deben compartir.
    ''' <seealso cref="Sydadex.Sql.Authorization"></seealso>
    ''' </summary>
    Public Const AuthorizationAllMark As String = "*"
    ''' <summary>
    ''' Identificador de los usuarios anónimos del sistema SDL. Estos son ususarios que se conectan sin identificarse al servidor.
    ''' <seealso cref="Sydadex.Sql.Authorization"></seealso>
    ''' </summary>
    Public Const AuthorizationAnonymousMark As String = "?"

    Private Shared DefaultRead As New Authorization With {.Access = AccessType.R, .UserName = AuthorizationAllMark}
    Public Shared DefaultDeny As New Authorization With {.Access = AccessType.D, .UserName = AuthorizationAllMark}
    Public Shared DefaultAnonymous As New AuthenticatedUser
    ''' <summary>
    ''' Proveedor de usuarios para este usuario. A veces este atributo puede ser nulo. Por ejemplo cuando se recupera una lista de usuarios, no resulta eficaz
    ''' recopilar la misma información varias veces.
    ''' </summary>
    ''' <remarks>Se usa este prooveedor para obtener la autorización en el caso de que el usuario no esta autorizado, obtener la lista de grupos a los que pertenece.</remarks>
    Public ReadOnly Repository As IUserGroup

    ''' <summary>
    ''' Constructor sin parámetros para conseguir retrocompatibilidad con la serialización tipo SDL.
    ''' </summary>
    Sub New()
        Me.New(SydadexAuthenticationMode.None, "?", Nothing)
    End Sub

    Sub New(mode As SydadexAuthenticationMode, name As String, repository As IUserGroup)
        Me.Mode = mode
        Me.Username = name
        Me.Groups = repository.TryGruposDe(name)
        Me.Repository = repository
        Me.DomainName = repository?.Name
        Me.DomainPath = repository?.Path
    End Sub

    ''' <summary>
    ''' Permiso efectivo que el usuario tiene sobre la carpeta o fichero especificado como parámetro.
    ''' </summary>
    ''' <remarks>El sistema de autorizaciones se emplea para restringir acceso a este usuario a carpetas protegidas.</remarks>
    Public Function AutorizacionEfectiva(file As FileSystemInfo) As IAuthorization
        Return AutorizacionEfectiva(file.TryAuthorizations)
    End Function
    ''' <summary>
    ''' Permiso efectivo que el usuario tiene sobre la ubicación especificadas como parámetro.
    ''' </summary>
    ''' <remarks>El sistema de autorizaciones lleva asociada cada ubicación de un fichero auto-autorizaciones.json que especifica los permisos que usuarios anónimos, autenticados y cada usuario o grupo concreto tiene sobre este elemento y sus descendientes.
    ''' Estas ubicaciones normalmente están restringidas a usuarios de la compañia; sin embargo mediante un parámetro configuramos ubicaciones que son también de acceso para usuarios anónimos en Internet, protegido por un password que deben suministrar en cada solicitud('Website-Key').</remarks>
    Public Function AutorizacionEfectiva(location As ILocation) As IAuthorization
        Return AutorizacionEfectiva(location.TryAuthorizations)
    End Function

    Public Function IsAuthorized(cat As ICommonCatalog) As Boolean
        Return HasReadAccess(cat.Authorizations)
    End Function

    Public Function IsAuthorized(bi As ICommonBusinessItem) As Boolean
        Return HasReadAccess(bi.Authorizations)
    End Function

    ''' <summary>
    ''' Comprueba si la secuencia de permisos indica allows lectura o lectura y escritura al usuario.
    ''' </summary>
    Public Function HasReadAccess(auths As IEnumerable(Of IAuthorization)) As Boolean
        Return AutorizacionEfectiva(auths).Access.HasReadAccess
    End Function
    ''' <summary>
    ''' Permiso efectivo del usuario sobre un elemento tomando en cuenta la secuencia de permisos que le son asociados. La secuencia de permisos especifica los permisos que usuarios anónimos, autenticados y cada usuario o grupo concreto tiene
    ''' sobre un elemento. Sirve para los ficheros (denang) o ubicaciones (identificado por la url).
    ''' <see cref="Sydadex.Sql.Authorization"/>
    ''' </summary>
    Public Function AutorizacionEfectiva(auths As IEnumerable(Of IAuthorization)) As IAuthorization
        If auths.IsNullOrEmpty Then Return DefaultRead
        Dim au = auths.EmptyIfNull.LastOrDefault(Function(p) Me.Applies(p))
        If au Is Nothing Then Return DefaultDeny
        Return au
    End Function

    Private Function Applies(permiso As IAuthorization) As Boolean
        Dim varUsername As String = permiso.UserName
        Select Case varUsername
            Case AuthorizationAllMark
                Return True
            Case AuthorizationAnonymousMark
                Return Me.IsAnonymous Or Not permiso.Access = AccessType.D
            Case Else
                If varUsername.EsEquivalente(Me.Username) Then Return True
                If Me.Groups.EmptyIfNull.Any(Function(groupName) varUsername.EsEquivalente(groupName)) Then Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Checks if the user has read access to file.
    ''' </summary>
    Public Function IsAuthorized(fi As FileSystemInfo, Optional accesRequired As AccessType = AccessType.R) As Boolean
        Dim varAccessType = AccessTypeTo(fi)

        If accesRequired = varAccessType Then Return True
        If accesRequired = AccessType.R And varAccessType = AccessType.RW Then Return True

        Return False
    End Function

    Public Function IsAuthorized(location As ILocation, Optional accesRequired As AccessType = AccessType.R) As Boolean
        Dim varAccessType = AccessTypeTo(location)

        If accesRequired = varAccessType Then Return True
        If accesRequired = AccessType.R And varAccessType.HasReadAccess Then Return True

        Return False
    End Function

    Public Function AccessTypeTo(fi As FileSystemInfo) As AccessType
        Dim au = AutorizacionEfectiva(fi)
        If au Is Nothing Then Return AccessType.D
        Return au.Access
    End Function

    Public Function AccessTypeTo(location As ILocation) As AccessType
        Dim au = AutorizacionEfectiva(location)
        If au Is Nothing Then Return AccessType.D
        Return au.Access
    End Function

    Public Function HasReadWriteAccessTo(location As ILocation) As Boolean
        Return AccessTypeTo(location) = AccessType.RW
    End Function

    Public Function HasReadAccessTo(location As ILocation) As Boolean
        Return AccessTypeTo(location).HasReadAccess
    End Function
End Class

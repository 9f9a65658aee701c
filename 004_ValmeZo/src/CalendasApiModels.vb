Imports Sydadex.Sql

''' <summary>
''' Modelo extendido de inforamción de un repositorio github
''' </summary>
''' <remarks></remarks>
Public Class GithubRepository
#Region "Properties"
    ''' <summary>
    ''' This is the payload of Repository(owner, repo). Every collection may arrive as Nothing if
    ''' the service omits it.
    ''' </summary>
    Property Owner As GithubUser
    Property Name As String
    Property Url As Uri
    Property Description As String
    Property Categories As IEnumerable(Of GithubCategory)
    Property Discussions As IEnumerable(Of GithubDiscussion)
    Property Issues As IEnumerable(Of GithubDiscussion)
    Property Labels As IEnumerable(Of GithubLabel)
    ''' <summary>
    ''' System.Text.Json neither writes nor reads this property. After deserialization it stays
    ''' Nothing until code sets it.
    ''' </summary>
    <Text.Json.Serialization.JsonIgnore>
    Property Discussion As GithubDiscussion
#End Region

End Class

''' <summary>
''' Etiqueta github
''' </summary>
''' <remarks></remarks>
Public Class GithubLabel
#Region "Properties"
    ''' <summary>
    ''' Nombre de la etiqueta
    ''' </summary>
    Property Name As String
    ''' <summary>
    ''' Color en rgb
    ''' </summary>
    Property Color As String
    ''' <summary>
    ''' Descripción de la etiqueta
    ''' </summary>
    Property Description As String
#End Region

End Class

''' <summary>
''' A category reported by the service, with Id and Name only.
''' </summary>
Public Class GithubCategory
#Region "Properties"
    Property Id As String
    Property Name As String
#End Region

End Class
''' <summary>
''' Usuario Github
''' </summary>
Public Class GithubUser
#Region "Properties"
    ''' <summary>
    ''' Identificador del usuario
    ''' </summary>
    Property Login As String
    ''' <summary>
    ''' Nombre del usuario
    ''' </summary>
    Property Name As String
    ''' <summary>
    ''' Url con la imagen del avatar del usuario github
    ''' </summary>
    Property AvatarUrl As String
#End Region

End Class

''' <summary>
''' One model serves both discussions and issues. Repository.Issues and IssuesList both use it.
''' </summary>
Public Class GithubDiscussion
#Region "Properties"
    ''' <summary>
    ''' Propietario del repositorio, login
    ''' </summary>
    Property RepositoryOwner As String
    ''' <summary>
    ''' Nombre de repositorio
    ''' </summary>
    Property RepositoryName As String
    ''' <summary>
    ''' Identificador del post
    ''' </summary>
    Property Id As String
    ''' <summary>
    ''' Number is separate from Id, and both are kept as received.
    ''' </summary>
    Property Number As Integer
    ''' <summary>
    ''' Autor del post
    ''' </summary>
    Property Author As GithubUser
    ''' <summary>
    ''' Título del post
    ''' </summary>
    Property Title As String
    ''' <summary>
    ''' This is computed from Title and yields Nothing when Title is Nothing. It is serialized, but
    ''' ignored on deserialization because it has no setter.
    ''' </summary>
    Public ReadOnly Property SeoTitle As String
        Get
            Return Title?.NiceUrlName
        End Get
    End Property
    ''' <summary>
    ''' Url para editar el post
    ''' </summary>
    Property Url As Uri
    ''' <summary>
    ''' Fecha de creación
    ''' </summary>
    Property CreationDate As Date
    ''' <summary>
    ''' Fecha de última actualización
    ''' </summary>
    Property UpdatedDate As Date
    ''' <summary>
    ''' En el caso de los issues, fecha de cierre
    ''' </summary>
    Property ClosedDate As Date?
    ''' <summary>
    ''' Etiquetas del issue
    ''' </summary>
    Property Labels As IEnumerable(Of GithubLabel)
    ''' <summary>
    ''' Categoría
    ''' </summary>
    Property Category As GithubCategory
    ''' <summary>
    ''' Descripción
    ''' </summary>
    Property Body As String
    ''' <summary>
    ''' Versión html de la descripción
    ''' </summary>
    Property BodyHtml As String
    ''' <summary>
    ''' Versión descriptiva en texto del cuerpo
    ''' </summary>
    Property BodyText As String
#End Region


#Region "Readonly properties"

    ''' <summary>
    ''' Closed state depends only on ClosedDate. Discussions, which never get a close date, always
    ''' report False.
    ''' </summary>
    Public ReadOnly Property IsClosed() As Boolean
        Get
            Return ClosedDate IsNot Nothing
        End Get
    End Property

#End Region


#Region "Functions"

    ''' <summary>
    ''' Declared without As, so the return type is Object holding a Boolean. Names are compared with
    ''' '=', so Option Compare decides case sensitivity. Duplicate label names still give a single
    ''' True.
    ''' </summary>
    Function HasLabel(name As String)
        Return (From l In EmptyIfNull(Labels)
                Where l.Name = name).FirstOrDefault IsNot Nothing
    End Function

#End Region


End Class

''' <summary>
''' Categorias comunes de funcionalidades
''' </summary>
Public Class Categories
    ''' <summary>
    ''' Funciones genéricas para la programación
    ''' </summary>
    Public Const Programacion As String = "Programación"
    ''' <summary>
    ''' Funciones para interactuar con AWS
    ''' </summary>
    Public Const Amazon As String = "Amazon Web Services"
    ''' <summary>
    ''' Funciones para interacutar con GitHub
    ''' </summary>
    Public Const Github As String = "GitHub"
    ''' <summary>
    ''' Funciones para interactuar con bases de datos tipo SQL Server
    ''' </summary>
    Public Const SqlServer As String = "Sql Server"
    ''' <summary>
    ''' Funciones para realizar operaciones de alta carga de datos en repositorios
    ''' </summary>
    Public Const Bulk As String = "Bulk"
    ''' <summary>
    ''' Funciones relacionadas con el sistema
    ''' </summary>
    Public Const System As String = "Sistema"
    ''' <summary>
    ''' Funciones para el envío y recepción de mensajes de correo electrónico
    ''' </summary>
    Public Const Mail As String = "Correo electrónico"
    ''' <summary>
    ''' Funciones relacionadas con el navegador web
    ''' </summary>
    Public Const Web As String = "Web"
    ''' <summary>
    ''' Funciones web para prover datos a terceros aplicativos
    ''' </summary>
    Public Const WebServices As String = "Web services"
    ''' <summary>
    ''' Funcionalidades relacionadas con el desarrollo, depuración y acelerad de tiempos de desarrollo
    ''' </summary>
    Public Const Developer As String = "Programación"
    ''' <summary>
    ''' Funcionalidades para instalar y validar aplicaciones y software
    ''' </summary>
    Public Const Deploy As String = "Deploy"
    ''' <summary>
    ''' Funcionalidades relacionadas con la ejecución de tareas programadas
    ''' </summary>
    Public Const Job As String = "Ejecución"
    ''' <summary>
    ''' Funcionalidades obsoletas
    ''' </summary>
    Public Const Obsoleto As String = "Obsoleto"
End Class

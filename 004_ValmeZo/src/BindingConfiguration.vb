Imports System.IO
Imports Sydadex.Sql

''' <summary>
''' Collección de características que especifican un binding y en qué ubicación disco se buscan los binding.json.
''' </summary>
<SDL("BINDING CONFIGURATION")>
Public Class BindingConfiguration
    ''' <summary>
    '''  Nombre del binding.
    ''' </summary>
    Public Property Name As String
    ''' <summary>
    '''  Ubicación disco donde se encuentra el binding.
    ''' </summary>
    Public Property Location As IDirectoryLocation
    ''' <summary>
    '''  Host externo a través del cual se accede al binding.
    ''' </summary>
    Public Property Host As HostString = CType("*", HostString)
    ''' <summary>
    '''  Sistema de autenticacion para el binding.
    ''' </summary>
    Public Property AuthenticationMode As SydadexAuthenticationMode
    ''' <summary>
    '''  Se permite el acceso anónimo al binding?
    ''' </summary>
    Public Property AllowAnonymousAccess As Boolean
    ''' <summary>
    '''  El binding se encuentra disponible para su uso?
    ''' </summary>
    Public Property IsEnabled As Boolean = True
    ''' <summary>
    '''  Propiedades del binding que se encuentra en el fichero binding.json.
    ''' </summary>
    <NoSerialize> Public ReadOnly Property Properties As IBindingProperties
        Get
            Return Location?.BindingProperties
        End Get
    End Property

    ''' <summary>
    '''  Ubicación del catálogo activo del binding que puede ser modificado por el usuario <see cref="SpecialFolders.Secondary"/>
    ''' </summary>
    <NoSerialize> Public ReadOnly Property ActiveCatalogsLocation As IDirectoryLocation
        Get
            Return CatalogsLocation.IfIsNull(Me.Location)
        End Get
    End Property
    ''' <summary>
    ''' Carpeta de catálogos deseada. 
    ''' Al ser nula Si no está especificada la ubicación predeterminada se busca en la secundaria seguida de la principal <see cref="SpecialFolders"/>.
    ''' Necesaria actualmente por razones de compatibilidad.
    ''' </summary>
    <DontSerializeEmpty> Public Property CatalogsLocation As IDirectoryLocation

#Region "Contructores"
    Public Sub New()

    End Sub

    <JustForTestingProposes>
    Public Sub New(dir As DirectoryInfo)
        Me.Location = New DirectoryLocation(dir)
    End Sub

#End Region
End Class

''' <summary>
''' Servicio que expone una API JSon para el consumo mobile. Va a servir como apertura
''' de puertos desde el servidor Web para acceder a las UILibraries.
''' </summary>
''' <remarks></remarks>
Public Class JsonApiSiteProperties
    Implements IBindingProperties
    ''' <summary>
    ''' Read-only: every instance reports SiteTypes.JsonApi.
    ''' </summary>
    Public ReadOnly Property Type As SiteTypes = SiteTypes.JsonApi Implements IBindingProperties.Type
    Public Property Users As IUserGroup Implements IBindingProperties.Users
End Class

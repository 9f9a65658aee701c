Public Class SiteBindingProperties
    Implements IBindingProperties

    ''' <summary>
    ''' Type is read-only and every instance reports SydadexXmlSite.
    ''' </summary>
    Public ReadOnly Property Type As SiteTypes = SiteTypes.SydadexXmlSite Implements IBindingProperties.Type

    Public Property IndexDocument As String

    Public Property RouteMarkdownFiles As Boolean

    Public Property RouteSydadexXmlFiles As Boolean

    Public Property Users As IUserGroup Implements IBindingProperties.Users

End Class

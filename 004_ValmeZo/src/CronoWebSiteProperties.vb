' Binding properties whose site Type is fixed to SiteTypes.SydadexWeb, with a settable user group,
' both exposed through IBindingProperties.
Imports ValmeZo.Authentication
Imports System.DirectoryServices.AccountManagement
Imports Microsoft.IdentityModel.Tokens

Public Class CronoWebSiteProperties
    Implements IBindingProperties
    ReadOnly Property Type As SiteTypes = SiteTypes.SydadexWeb Implements IBindingProperties.Type
    Property Users As IUserGroup Implements IBindingProperties.Users

End Class

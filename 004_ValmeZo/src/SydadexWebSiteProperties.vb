''' <summary>
''' The binding properties of a Sydadex web site: the new name of CronoWebSiteProperties, which
''' holds them.
''' </summary>
Public Class SydadexWebSiteProperties
    Inherits CronoWebSiteProperties
End Class

' Exception whose message is the localized text for an unauthorized catalog access.
Imports Sydadex.Sql
Public Class CatalogNotAuthorizedException
    Inherits SydadexException

    Public Sub New()
        MyBase.New(Language.Literals.UnauthorizedAccessToTheCatalog)
    End Sub

End Class

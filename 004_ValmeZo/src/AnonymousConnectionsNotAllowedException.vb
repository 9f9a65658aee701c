' Exception whose message is the localized text for disallowed anonymous connections.
Imports Sydadex.Sql
Public Class AnonymousConnectionsNotAllowedException
    Inherits SydadexException

    Public Sub New()
        MyBase.New(Language.Literals.AnonymousConnectionsNotAllowed)
    End Sub

End Class

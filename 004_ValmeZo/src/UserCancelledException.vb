' Exception with the localized message for an action the user cancelled.
Imports Sydadex.Sql
Public Class UserCancelledException
    Inherits SydadexException
    Public Sub New()
        MyBase.New(Language.Literals.ActionCanceledByTheUser)
    End Sub
End Class

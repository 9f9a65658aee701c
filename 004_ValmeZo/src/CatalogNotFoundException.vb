' Exception whose localized message names the missing catalog, filled in by String.Format.
Imports Sydadex.Sql
Public Class CatalogNotFoundException
    Inherits SydadexException

    Public Sub New(catalogName As String)
        MyBase.New(String.Format(Language.Literals.CatalogNotFoundParameterBetweenParentheses, catalogName))
    End Sub

End Class

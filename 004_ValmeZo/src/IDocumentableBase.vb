Imports Sydadex.Sql

''' <summary>
''' Element whose documentation is kept as plain text inside the element itself.
''' </summary>
Public Interface IDocumentableBase
    Property Documentation As String
End Interface

Imports Sydadex.Sql

''' <summary>
''' Maps an embedded resource key to its relative output path.
''' </summary>
<SDL("RESOURCE ENTRY")> Public Class ResourceEntry
    Public Property ResourceName As String
    Public Property Path As String
End Class

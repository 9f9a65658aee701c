' Plain data holders for an installer registry key and its typed name and value entries; every key
' carries the same fixed Action value.
Imports Sydadex.Sql

<SDL("RegistryKey")>
Public Class WixRegistryKey

    Public Property Root As String
    Public Property Key As String
    Public ReadOnly Action As String = "createAndRemoveOnUninstall"
    Public Property Values As New List(Of WixRegistryValue)

End Class

<SDL("RegistryValue")>
Public Class WixRegistryValue

    ''' <summary>
    ''' String, DWORD, or Binary.
    ''' </summary>
    Public Property Type As String

    Public Property Name As String
    Public Property Value As String

End Class

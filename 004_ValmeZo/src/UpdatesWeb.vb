' Reads release metadata from the update server. Every request goes through ReadString, which
' appends a random 16-character query string to the path under Uris.UpdateBase so each URL differs
' between calls and caches do not return an earlier response. GetFromWeb turns the text into a
' typed object through TryJsonDeserialize.
Imports Sydadex.Sql

Public MustInherit Class UpdatesWeb : Implements Sydadex.Sql.IStatic

    Public Shared Function GetLastVersionTxt(releaseName As String) As Version
        ' For release "x", reads x/last.txt and converts its text with TryToVersion.
        Return ReadString(String.Format("{0}/{1}", releaseName, "last.txt")).TryToVersion
    End Function

    Public Shared Function GetLastReleaseItem(releaseName As String) As ReleaseItem
        Return GetFromWeb(Of ReleaseItem)(String.Format("{0}/{1}", releaseName, "last.json"))
    End Function

    Public Shared Function GetHistory(releaseName As String) As IEnumerable(Of ReleaseItem)
        Return GetFromWeb(Of IEnumerable(Of ReleaseItem))(String.Format("{0}/{1}", releaseName, "history.json"))
    End Function

    Public Shared Function GetAllProducts() As IEnumerable(Of AuditProduct)
        ' Reads last.json at the server root rather than under a release name.
        Return GetFromWeb(Of IEnumerable(Of AuditProduct))("last.json")
    End Function

    Public Shared Function GetFromWeb(Of T)(path As String) As T
        Return ReadString(path).TryJsonDeserialize(Of T)
    End Function

    Public Shared Function ReadString(path As String) As String
        Return ExtensionesDeUri.TryDownloadString(Uris.UpdateBase.CombineUrl($"{path}?{Maths.RandomPassword(16)}"))
    End Function

End Class

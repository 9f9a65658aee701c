' Maps names to help-page URIs taken from the sitemap entries in CommonResources. File lookups and
' directory lookups filter that same list, and assembly names are reduced to a directory name
' before the lookup.
Imports Crono.Sql

Public MustInherit Class Help
    Implements IStatic

    Protected Sub New()
    End Sub

    Public Shared ReadOnly Property HelpUris As IEnumerable(Of Uri)
        Get
            Return CommonResources.HelpSitemap.Select(Function(s) s.ToUri).ToList
        End Get
    End Property
    Public Shared Function GetHelpUri(name As String) As Uri
        ' "$" is dropped before the loose EsEquivalente comparison with the URI's file name.
        name = name.Replace("$", "")

        Return HelpUris.Where(Function(u) Not u.IsDirectoryUri AndAlso u.GetFileNameWithoutExtension.EsEquivalente(name)).SingleIfOnlyOne
    End Function

    Public Shared Function GetDirectoryHelpUri(name As String) As Uri
        name = name.Replace("$", "")
        Return HelpUris.Where(Function(u) u.IsDirectoryUri AndAlso u.GetDirectoryName.EsEquivalente(name)).SingleIfOnlyOne
    End Function

    Public Shared Function GetAssemblyUri(assemblyName As String) As Uri
        If Not assemblyName.StartsWith("Crono") Then
            Return Nothing
        Else
            ' Substring(5) drops the "Crono" prefix checked above, so "CronoQuery" becomes "Query"
            ' before Supress("32") and the directory lookup.
            assemblyName = assemblyName.Substring(5).Supress("32")
            Return GetDirectoryHelpUri(assemblyName)
        End If
    End Function

    Public Shared Function CronoSqlFunctionsUri() As Uri
        Return GetDirectoryHelpUri("functions")
    End Function

End Class

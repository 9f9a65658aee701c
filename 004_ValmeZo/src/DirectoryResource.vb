' Copies a folder of embedded resources from T's assembly to disk. The folder name comes from T's
' Description attribute, and each resource keeps its path below that folder.
Imports Sydadex.Sql

Public MustInherit Class DirectoryResource(Of T)
    Implements IStatic

    Public Shared ReadOnly Property Assembly As Reflection.Assembly
        Get
            Return GetType(T).Assembly
        End Get
    End Property

    Public Shared Sub ExtractTo([out] As IO.DirectoryInfo)
        Dim parentDirectory = Sydadex.Sql.ExtensionesDeType.GetAttribute(Of Sydadex.Sql.DescriptionAttribute)(GetType(T)).Description
        Dim resources As New ResourceBuilder(DirectoryResource(Of T).Assembly)
        ' The trailing backslash stops a sibling folder such as "Templates2\x" from matching
        ' "Templates".
        Dim entries = resources.Entries.Where(Function(a) a.Path.StartsWith(parentDirectory & "\")).ToList
        If entries.Count = 0 Then
            Throw New SydadexException(String.Format(Language.Literals.ResourceDirectoryNotExistsParameterBetweenQuotes, parentDirectory))
        End If
        For Each _resource In entries
            ' Strips the folder prefix and its backslash: with folder "Templates", the resource
            ' "Templates\a\b.txt" is written to out combined with "a\b.txt".
            Dim name = _resource.Path.Substring(parentDirectory.Length + 1)
            Dim file = [out].Combine(name)
            resources.CopyTo(file, _resource)
        Next
    End Sub

    Protected Sub New()

    End Sub
End Class

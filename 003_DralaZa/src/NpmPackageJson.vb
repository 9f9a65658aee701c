' Loads a package.json into memory, exposes its version field as a System.Version and rewrites
' that field in the text; Save writes the text back without a byte order mark. The file is read
' once in the constructor, so later changes on disk are not seen until a new instance is made. The
' directory properties are derived from the file's folder.
Imports ValmeZo
Imports Sydadex.Sql
Imports System.Text.RegularExpressions
Public Class NpmPackageJson

    ReadOnly Property File As IO.FileInfo

    Sub New(file As IO.FileInfo)
        _File = file
        Content = Me.File.ReadAllText
    End Sub

    Property Content As String

    Private ReadOnly Property Match() As System.Text.RegularExpressions.Match
        Get
            ' Matches "version": "1.2.3" and captures 1.2.3; a second "version" key anywhere in
            ' the text makes the lookup throw.
            Dim rx = <![CDATA[\"version\":\s*\"([\w\s\.]*)\"]]>.Value
            Dim Matchs = Regex.Matches(Content, rx)
            If Matchs.Count = 1 Then
                Return Matchs(0)
            Else
                Throw New NotExpectedException("No se ha encontrado la versión del fichero package.json")
            End If
        End Get
    End Property

    Property Version As System.Version
        Get
            Return Match.Groups(1).Value.TryToVersion
        End Get
        Set(value As System.Version)
            Dim m As String = Match.Value
            ' Swaps the version only inside the matched fragment, then puts that fragment back
            ' into the whole content.
            Dim s = m.Replace(Me.Version.ToString, value.ToString)
            Content = Content.Replace(m, s)
        End Set
    End Property

    Sub Save()
        File.WriteTextWithoutBOM(Content)
    End Sub

    ReadOnly Property Directory As IO.DirectoryInfo
        Get
            Return File.Directory
        End Get
    End Property
    ReadOnly Property DistDirectory As IO.DirectoryInfo
        Get
            Return Directory.CombineDirectory("dist")
        End Get
    End Property

    ReadOnly Property DocsDirectory As IO.DirectoryInfo
        Get
            Return Directory.CombineDirectory("docs")
        End Get
    End Property

End Class

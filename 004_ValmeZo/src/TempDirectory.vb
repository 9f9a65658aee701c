' Wraps the shared temp directory from SydadexDirectories with helpers that build file and folder
' paths inside it, create temporary files by extension and give each test its own emptied folder.
' The path helpers delegate to extension methods on the Directory property, which is read once
' when the class initialises.
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public MustInherit Class TempDirectory : Implements Sydadex.Sql.IStatic

    Private Shared ReadOnly Property Directory As IO.DirectoryInfo = SydadexDirectories.TempDirectory

    ''' <summary>
    ''' CallerMemberName fills name with the calling method's name, so each caller gets
    ''' MyTest\&lt;method&gt;, deleted and recreated empty on every call.
    ''' </summary>
    Public Shared Function MyTestEmptyDirectory(<CallerMemberName> Optional name As String = Nothing) As IO.DirectoryInfo
        Dim MyDir As IO.DirectoryInfo = SydadexDirectories.TempDirectory.CombineDirectory("MyTest").
                                                                       CombineExistingDirectory(name)

        MyDir.DeleteIfExists

        MyDir.Create()

        Return MyDir

    End Function

    Public Shared Function GetTempTxtFile() As IO.FileInfo
        Return GetTempFile("*.txt")
    End Function

    Public Shared Function GetTempFile(extension As String) As IO.FileInfo
        ' "*.txt", ".txt" and "txt" are all reduced to "txt" before the lookup.
        extension = extension.TrimStart("*"c).TrimStart("."c)
        Return ExtensionesDeDirectoryInfo.GetTempFile(Directory, extension)
    End Function

    Public Shared Function GetTempFile(extension As FileExtensions) As IO.FileInfo
        ' The enum member's name serves as the extension text.
        Return GetTempFile(extension.ToString)
    End Function

    Public Shared Function CombineDirectory(name As String) As IO.DirectoryInfo

        Return Directory.CombineDirectory(name)

    End Function

    Public Shared Function CombineExistingDirectory(name As String) As IO.DirectoryInfo

        Return Directory.CombineExistingDirectory(name)

    End Function

    Public Shared Function Combine(name As String) As IO.FileInfo

        Return Directory.Combine(name)

    End Function

    Public Shared Function Combine(name As String, extension As FileExtensions) As IO.FileInfo

        Return Directory.Combine(name, extension)

    End Function

    Public Shared Function CreateTempDirectory() As IO.DirectoryInfo

        Return Directory.CreateTempDirectory

    End Function

End Class

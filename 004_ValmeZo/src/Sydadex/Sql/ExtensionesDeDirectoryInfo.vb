Imports System.IO
Imports System.Runtime.CompilerServices

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Directories: paths under them, creating and deleting, and finding files.
    ''' </summary>
    Public Module ExtensionesDeDirectoryInfo

        ''' <summary>
        ''' The file of that name (or relative path, with "\" or "/" between its parts) in the
        ''' directory.
        ''' </summary>
        <Extension>
        Public Function Combine(dir As DirectoryInfo, name As String) As FileInfo
            Return New FileInfo(Path.Combine(dir.FullName, LocalSeparators(name)))
        End Function

        ''' <summary>
        ''' The sub-directory of that name (or relative path, with "\" or "/" between its parts); it
        ''' may not exist.
        ''' </summary>
        <Extension>
        Public Function CombineDirectory(dir As DirectoryInfo, name As String) As DirectoryInfo
            Return New DirectoryInfo(Path.Combine(dir.FullName, LocalSeparators(name)))
        End Function

        ''' <summary>
        ''' The relative path with the separator of this system (documents written on Windows keep
        ''' "\").
        ''' </summary>
        Private Function LocalSeparators(relativePath As String) As String
            If relativePath Is Nothing Then Return Nothing
            Return relativePath.Replace("\"c, Path.DirectorySeparatorChar).Replace("/"c, Path.DirectorySeparatorChar)
        End Function

        ''' <summary>
        ''' The sub-directory, created when it does not exist.
        ''' </summary>
        <Extension>
        Public Function CombineExistingDirectory(dir As DirectoryInfo, name As String) As DirectoryInfo
            Return dir.CombineDirectory(name).CreateIfNotExists()
        End Function

        <Extension>
        Public Function CreateIfNotExists(dir As DirectoryInfo) As DirectoryInfo
            If dir Is Nothing Then Return Nothing
            dir.Refresh()
            If Not dir.Exists Then dir.Create()
            dir.Refresh()
            Return dir
        End Function

        ''' <summary>
        ''' Deletes the directory with all it holds, when it exists.
        ''' </summary>
        <Extension>
        Public Sub DeleteIfExists(dir As DirectoryInfo)
            If dir Is Nothing Then Return
            dir.Refresh()
            If dir.Exists Then dir.Delete(True)
            dir.Refresh()
        End Sub

        ''' <summary>
        ''' Makes it the current directory of the process.
        ''' </summary>
        <Extension>
        Public Sub SetAsCurrent(dir As DirectoryInfo)
            Environment.CurrentDirectory = dir.FullName
        End Sub

        ''' <summary>
        ''' True when the other is this directory or lies inside it.
        ''' </summary>
        <Extension>
        Public Function Contains(dir As DirectoryInfo, other As FileSystemInfo) As Boolean
            If dir Is Nothing OrElse other Is Nothing Then Return False
            Dim root = Path.TrimEndingDirectorySeparator(dir.FullName) & Path.DirectorySeparatorChar
            Dim full = Path.TrimEndingDirectorySeparator(other.FullName) & Path.DirectorySeparatorChar
            Return full.StartsWith(root, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' The path of the file or directory from this directory ("sub\file.txt").
        ''' </summary>
        <Extension>
        Public Function RelativePath(dir As DirectoryInfo, fs As FileSystemInfo) As String
            Return Path.GetRelativePath(dir.FullName, fs.FullName)
        End Function

        <Extension>
        Public Function RelativePath(dir As DirectoryInfo, fullName As String) As String
            Return Path.GetRelativePath(dir.FullName, fullName)
        End Function

        ''' <summary>
        ''' The working folder of the git repository the directory is in (itself or the nearest
        ''' parent with a .git), or Nothing.
        ''' </summary>
        <Extension>
        Public Function GitDirectory(dir As DirectoryInfo) As DirectoryInfo
            Dim current = dir
            While current IsNot Nothing
                If current.IsGitDirectory() Then Return current
                current = current.Parent
            End While
            Return Nothing
        End Function

        ''' <summary>
        ''' True for the working folder of a git repository.
        ''' </summary>
        <Extension>
        Public Function IsGitDirectory(dir As DirectoryInfo) As Boolean
            Return dir IsNot Nothing AndAlso (Directory.Exists(Path.Combine(dir.FullName, ".git")) OrElse File.Exists(Path.Combine(dir.FullName, ".git")))
        End Function

        ''' <summary>
        ''' The directory and, at every depth, its sub-directories that are not hidden (a hidden one is
        ''' skipped with all it holds).
        ''' </summary>
        <Extension>
        Public Iterator Function AllVisibleDirectories(dir As DirectoryInfo) As IEnumerable(Of DirectoryInfo)
            If dir Is Nothing OrElse Not dir.Exists Then Return
            Yield dir
            For Each d In dir.GetDirectories().OrderBy(Function(x) x.Name, StringComparer.OrdinalIgnoreCase)
                If d.Name.StartsWith(".") OrElse d.Attributes.HasFlag(FileAttributes.Hidden) Then Continue For
                For Each sd In d.AllVisibleDirectories()
                    Yield sd
                Next
            Next
        End Function

        ''' <summary>
        ''' The files of the directory itself that match the pattern ("*.sql"), by name.
        ''' </summary>
        <Extension>
        Public Function FindFilesTopDirectory(dir As DirectoryInfo, pattern As String) As IEnumerable(Of FileInfo)
            If dir Is Nothing OrElse Not dir.Exists Then Return Enumerable.Empty(Of FileInfo)
            Return dir.GetFiles(If(String.IsNullOrWhiteSpace(pattern), "*", pattern.Trim()), SearchOption.TopDirectoryOnly).OrderBy(Function(f) f.Name, StringComparer.OrdinalIgnoreCase).ToList()
        End Function

        ''' <summary>
        ''' The files that match any of the patterns (a text may hold several, separated by ";" or ","),
        ''' in the directory or, with searchAll, in all its sub-directories too; each file once.
        ''' </summary>
        <Extension>
        Public Function FindFiles(dir As DirectoryInfo, patterns As Object, Optional searchAll As Boolean = False) As IEnumerable(Of FileInfo)
            If dir Is Nothing OrElse Not dir.Exists Then Return Enumerable.Empty(Of FileInfo)
            Dim list As IEnumerable(Of String)
            If patterns Is Nothing Then
                list = {"*"}
            ElseIf TypeOf patterns Is String Then
                list = CStr(patterns).Split({";"c, ","c}, StringSplitOptions.RemoveEmptyEntries Or StringSplitOptions.TrimEntries)
            Else
                list = CType(patterns, IEnumerable).Cast(Of Object).Select(Function(p) p?.ToString()).Where(Function(p) Not String.IsNullOrWhiteSpace(p))
            End If
            Dim mode = If(searchAll, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly)
            Return list.SelectMany(Function(p) dir.GetFiles(p.Trim(), mode)).
                        GroupBy(Function(f) f.FullName, StringComparer.OrdinalIgnoreCase).Select(Function(g) g.First()).
                        OrderBy(Function(f) f.FullName, StringComparer.OrdinalIgnoreCase).ToList()
        End Function

        ''' <summary>
        ''' The first file of that name (or pattern) in the directory or its sub-directories, or Nothing.
        ''' </summary>
        <Extension>
        Public Function FindFile(dir As DirectoryInfo, name As String) As FileInfo
            Return dir.FindFiles(name, searchAll:=True).FirstOrDefault()
        End Function

    End Module

End Namespace

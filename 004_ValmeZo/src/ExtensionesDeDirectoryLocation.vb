' Extension methods over IDirectoryLocation that pick icons, read and write settings through the
' directory's ConfigFile, list and locate files, and compute relative paths. Settings pass through
' ConfigFile. Header properties are written only after that file is made to exist.
' BindingProperties reads the "Type" header first to choose which object type ReadObject
' deserializes. File listing turns a FileExtensions value into one comma-joined pattern string for
' GetFiles, while FindOut walks up the tree and GetAllDirectories walks down it.
Imports System.IO
Imports Sydadex.Sql

Public Module ExtensionesDeDirectoryLocation

    <Runtime.CompilerServices.Extension>
    Public Sub CreateIfNotExists(dirLocation As IDirectoryLocation)
        If Not dirLocation.Exists Then dirLocation.Create()
    End Sub

    <Runtime.CompilerServices.Extension>
    Public Function Icon16(dirLocation As IDirectoryLocation) As Images16
        ' The null-conditional sends a Nothing location to the generic folder icon, the same as a
        ' location with no drive.
        Dim drive = dirLocation?.Drive
        If drive Is Nothing Then Return Images16.Folder
        Return drive.Icon16
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function Icon32(dirLocation As IDirectoryLocation) As Images32
        Dim drive = dirLocation?.Drive
        If drive Is Nothing Then Return Images32.Folder
        Return drive.Icon32
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function EngineContext(dirLocation As IDirectoryLocation) As EngineContext
        ' The directory is not consulted, so every call returns a fresh, separate context.
        Return New EngineContext
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function WriteHeaderProperty(Of T)(dir As IDirectoryLocation, name As String, value As T) As T
        ' Creating the config file first means the write always has a file to go into; the value
        ' is returned so a caller can assign and persist in one expression.
        dir.ConfigFile.CreateIfNotExists
        dir.ConfigFile.WriteHeaderProperty(name, value)
        Return value
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ReadHeaderProperty(Of T)(dir As IDirectoryLocation, name As String) As T
        Return dir.ConfigFile.ReadHeaderProperty(Of T)(name)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function TryReadHeaderProperty(Of T)(dir As IDirectoryLocation, name As String) As T
        ' Nothing is the fallback handed to [Try], which for T is its default value, such as 0 for
        ' Integer.
        Return [Try](Of T)(Function() dir.ReadHeaderProperty(Of T)(name), Nothing)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Sub SaveObject(Of T)(dir As IDirectoryLocation, item As T)
        dir.ConfigFile.SaveObject(item)
    End Sub

    <Runtime.CompilerServices.Extension>
    Public Function ReadObject(Of T)(dir As IDirectoryLocation) As T
        Dim file = dir.ConfigFile
        ' A missing config file is not an error: instead of reading, a new T built through the
        ' Create extension with Nothing is returned.
        If file.Exists Then Return file.ReadObject(Of T)
        Return CType(GetType(T).Create(Nothing), T)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function BindingProperties(dir As IDirectoryLocation) As IBindingProperties
        ' The "Type" header decides which concrete properties class the config file is read as; a
        ' type with no case here throws NotImplementedException.
        Select Case dir.ReadHeaderProperty(Of SiteTypes)("Type")
            Case SiteTypes.SydadexXmlSite : Return dir.ReadObject(Of SiteBindingProperties)
            Case SiteTypes.SydadexAnalysisServer : Return dir.ReadObject(Of SydadexAnalysisServerProperties)
            Case SiteTypes.SydadexWeb : Return dir.ReadObject(Of SydadexWebSiteProperties)
            Case SiteTypes.JsonApi : Return dir.ReadObject(Of JsonApiSiteProperties)
            Case Else : Throw New NotImplementedException
        End Select
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function FindOut(dir As IDirectoryLocation, filename As String) As IFileLocation
        ' Climbs through each ParentDirectory and returns the nearest match, so a file in the
        ' directory itself wins over one in its parent; the result is Nothing once the top is
        ' passed or when dir is Nothing.
        While dir IsNot Nothing
            Dim fileCandidate = dir.Combine(filename)
            If fileCandidate.Exists Then Return fileCandidate
            dir = dir.ParentDirectory
        End While
        Return Nothing
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function GetFilesTopDirectory(dir As IDirectoryLocation) As IEnumerable(Of IFileLocation)
        Return dir.GetFilesTopDirectory(FileExtensions.all)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function GetFilesAllDirectories(dir As IDirectoryLocation) As IEnumerable(Of IFileLocation)
        Return dir.GetFilesAllDirectories(FileExtensions.all)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function GetFilesAllDirectories(dir As IDirectoryLocation, ext As FileExtensions) As IEnumerable(Of IFileLocation)
        ' Patterns are joined into one string, so "*.txt" and "*.csv" become "*.txt,*.csv"; a
        ' Nothing list is treated as empty instead of throwing.
        Return dir.GetFiles(ext.Patterns.EmptyIfNull.Join(","), SearchOption.AllDirectories)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function GetFilesTopDirectory(dir As IDirectoryLocation, ext As FileExtensions) As IEnumerable(Of IFileLocation)
        Return dir.GetFiles(ext.Patterns.EmptyIfNull.Join(","), SearchOption.TopDirectoryOnly)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function Combine(dir As IDirectoryLocation, fileName As String, ext As FileExtensions) As IFileLocation
        Dim extName = ext.DefaultExtension
        ' EndsWith here is case-sensitive, so with ".html" the name "index" becomes "index.html"
        ' and "index.html" stays as it is, but "index.HTML" becomes "index.HTML.html".
        Dim nameWithExt = If(fileName.EndsWith(extName), fileName, fileName & extName)
        Return dir.Combine(nameWithExt)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function RelativePathOrNothing(dir As IDirectoryLocation, location As ILocation) As String
        ' Only a location whose path lies inside this directory's path gets a relative path, with
        ' the leading slash trimmed; "/a/b/c.txt" under "/a" gives "b/c.txt". Any other location,
        ' such as "/ab/c.txt", gives Nothing.
        Return If(IsWithinPath(dir.Localizator, location.Localizator),
                  location.Localizator.Substring(dir.Localizator.Length).TrimStartingSlash,
                  Nothing)
    End Function

    Private Function IsWithinPath(dirPath As String, path As String) As Boolean
        ' A bare prefix test is not enough, since "/a" is a prefix of "/ab"; the rest must be
        ' empty, or start with a slash, or the directory path must itself end in a slash.
        If Not path.StartsWith(dirPath) Then Return False
        Dim rest = path.Substring(dirPath.Length)
        ' Equal paths leave an empty rest and count as inside, as does an empty directory path;
        ' "/a" with "/a/b" leaves "/b", whose leading slash trims away.
        If rest.Length = 0 OrElse dirPath.Length = 0 OrElse rest.TrimStartingSlash.Length < rest.Length Then Return True
        ' Otherwise only a directory path ending in a slash qualifies: "/a/" with "/a/b" leaves
        ' "b", and its last character "/" trims to length 0.
        Return dirPath.Substring(dirPath.Length - 1).TrimStartingSlash.Length = 0
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function GetAllDirectories(dir As IDirectoryLocation) As IEnumerable(Of IDirectoryLocation)
        ' Immediate children come first, then every descendant of each child in child order;
        ' ToList runs the whole recursive walk now, and a directory with no subdirectories yields
        ' an empty list.
        Dim directories = dir.GetDirectories()
        Return directories _
            .Concat(directories.SelectMany(Function(subdir) subdir.GetAllDirectories())) _
            .ToList
    End Function
End Module

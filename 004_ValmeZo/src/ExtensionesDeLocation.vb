' Extension helpers over the location abstractions: they compare and classify locations, find
' drives and names, derive relative paths and parent directories, and walk up the directory chain.
' The walk finds the nearest components template and gathers authorizations. Authorizations are
' read from a metadata file or from a directory's "directory.config" header, then cached in a
' module-wide dictionary keyed by Localizator that lasts for the process unless forceUpdate is
' passed.
Imports Sydadex.Sql
Imports System.Runtime.CompilerServices
Public Module ExtensionesDeLocation

    ''' <summary>
    ''' Shared by all callers; an entry is replaced only when OwnAuthorizations runs with
    ''' forceUpdate or the key is absent.
    ''' </summary>
    Private DicAuthorizations As New StringDictionary(Of List(Of IAuthorization))

    <Extension()> Public Function IsSameLocation(ByVal location1 As ILocation, ByVal location2 As ILocation) As Boolean
        If location1 Is location2 Then Return True
        If location1 Is Nothing Or location2 Is Nothing Then Return False
        ' Two different objects count as the same location when their Localizator strings are
        ' equal.
        Return location1.Localizator = location2.Localizator
    End Function

    <Extension()> Public Function IsNullOrEmpty(location As ILocation) As Boolean
        Return location Is Nothing OrElse location.Localizator.IsNullOrEmpty()
    End Function

    <Extension()> Public Function FindRegisteredServer(location As ILocation) As RegisteredServer
        If location?.Drive Is Nothing Then Return Nothing
        Dim locationDrive As IDrive = location.Drive
        ' Picks the first configured server whose directory's drive has the same UniqueName.
        Return Config.Common.Servers.FirstOrDefault(Function(s) s.DirectoryLocation?.Drive?.UniqueName = locationDrive?.UniqueName)
    End Function

    <Extension()> Public Function Drive(location As ILocation) As IDrive
        If TypeOf location Is IDirectoryLocation Then
            Return DirectCast(location, IDirectoryLocation).Drive

        ElseIf TypeOf location Is IFileLocation Then
            ' A file's drive is taken from its parent directory.
            Return DirectCast(location, IFileLocation).ParentDirectory.Drive
        Else
            Return Nothing
        End If
    End Function

    <Extension()>
    Public Function IsLocal(location As ILocation) As Boolean
        ' Tests the concrete FileLocation and DirectoryLocation types, not the interfaces.
        Return TypeOf location Is FileLocation OrElse TypeOf location Is DirectoryLocation
    End Function

    <Extension()>
    Public Function IsAmazon(location As ILocation) As Boolean
        Return IsAmazon(location?.Drive)
    End Function

    <Extension()>
    Public Function IsGitHub(location As ILocation) As Boolean
        Return IsGitHub(location?.Drive)
    End Function

    <Extension()>
    Public Function IsAmazon(drive As IDrive) As Boolean
        Return TypeOf drive Is IAmazonS3Bucket
    End Function

    <Extension()>
    Public Function IsGitHub(drive As IDrive) As Boolean
        Return TypeOf drive Is IGitHubDrive
    End Function

    <Extension()> Public Function Exists(ByVal location As ILocation) As Boolean
        Return location.Exists
    End Function

    <Extension()> Public Function Name(location As ILocation) As String
        If TypeOf location Is IFileLocation Then
            ' Files give their name without extension; any other location type not listed throws.
            Return DirectCast(location, IFileLocation).FileNameWithoutExtension
        ElseIf TypeOf location Is IDirectoryLocation Then
            Return DirectCast(location, IDirectoryLocation).DirectoryName
        ElseIf TypeOf location Is UriLocation Then
            Return DirectCast(location, UriLocation).Uri.ToString
        ElseIf location Is Nothing Then
            Return String.Empty
        Else
            Throw New NotImplementedException
        End If
    End Function

    <Extension()> Public Function IsRoot(location As IRelativePathLocation) As Boolean
        ' Trailing slashes are trimmed, so "/" and "" count as root while "docs/" does not.
        Return location?.Path?.TrimEnd("/"c).IsNullOrEmpty
    End Function

    <Extension()> Public Function RelativeUri(location As IRelativePathLocation) As Uri
        Dim relativePath = location.Path?.TrimEnd("/"c)
        If relativePath Is Nothing Then Return Nothing
        Try
            ' A path that cannot form a relative Uri yields Nothing instead of throwing.
            Return New Uri(relativePath, UriKind.Relative)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    <Extension()> Public Function GetParentDirectory(location As IRelativePathLocation, drive As IDrive) As IDirectoryLocation
        ' The root and an empty path have no parent.
        If location.Path.IsNullOrEmpty OrElse {"/", "\"}.Contains(location.Path) Then Return Nothing
        Try
            Dim uri = RelativeUri(location)
            If uri IsNot Nothing Then
                Dim segments = uri.GetSegments()
                ' Joins every segment but the last and appends "/": if the segments are docs, a,
                ' b.md, the parent is "docs/a/". Any failure here also returns Nothing.
                Return drive.CreateDirectoryLocation($"{String.Join("/", segments.Take(segments.Count - 1))}/")
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    <Extension()> Public Function GetName(location As IRelativePathLocation) As String
        ' Yields Nothing when the path is invalid or the lookup throws.
        Return [Try](Of String)(Function() RelativeUri(location)?.GetFilename(), Nothing)
    End Function

    <Extension()> Public Function CmlComponentsGroups(file As ILocation) As IEnumerable(Of CmlComponentGroup)
        Dim componentsTemplate As ComponentsLocation = Template(file)
        If componentsTemplate IsNot Nothing Then
            Return componentsTemplate.AllGroups
        End If
        Return {}
    End Function

    <Extension()> Public Function CmlComponentsDictionary(file As ILocation) As StringDictionary(Of CmlComponent)
        ' Flattens the groups found by the template lookup below.
        Return ExtensionesDeFileSystemInfo.CmlComponentsDictionary(file.CmlComponentsGroups)
    End Function

    <Extension()> Public Function Template(location As ILocation) As ComponentsLocation
        ' The nearest template wins: a file's own header or a directory's config file is checked
        ' first.
        Dim header As IFileLocation = HeaderFile(location)
        If header IsNot Nothing AndAlso header.Exists Then
            Dim componentsTemplate = header.TryReadHeaderProperty(Of ComponentsLocation)("Template")
            If componentsTemplate IsNot Nothing Then Return componentsTemplate
        End If

        Dim parentDirectory = location.ParentDirectory
        If parentDirectory IsNot Nothing Then
            ' Otherwise the search recurses upward and ends with Nothing once no parent remains.
            Return parentDirectory.Template
        End If
        Return Nothing
    End Function

    <Extension()>
    Public Function HeaderFile(location As ILocation) As IFileLocation
        If TypeOf location Is IFileLocation Then
            ' A file is its own header; a directory uses its config file, and other kinds give
            ' Nothing.
            Return CType(location, IFileLocation)
        End If
        Return location.[TryCast](Of IDirectoryLocation)?.ConfigFile
    End Function

    <Extension()>
    Public Function TryAuthorizations(location As ILocation) As IEnumerable(Of IAuthorization)
        Dim defaultDeny = New List(Of IAuthorization)({AuthenticatedUser.DefaultDeny})
        ' If collecting the inherited authorizations throws, the result is a single DefaultDeny
        ' entry rather than an error.
        Return [Try](Of List(Of IAuthorization))(Function() location.Authorizations.ToList, defaultDeny)
    End Function

    <Extension()> Public Function OwnAuthorizations(location As ILocation) As IEnumerable(Of IAuthorization)
        Return OwnAuthorizations(location, False)
    End Function

    <Extension()> Public Function OwnAuthorizations(location As ILocation, ByVal forceUpdate As Boolean) As IEnumerable(Of IAuthorization)
        Dim key As String = location.Localizator
        If Not forceUpdate AndAlso DicAuthorizations.ContainsKey(key) Then
            ' The cached list is returned as it is stored and shares state with later updates to
            ' the same key.
            Return DicAuthorizations(key)
        Else
            Dim result As IEnumerable(Of IAuthorization) = {}
            If Not location.Exists Then
                result = {}

            ElseIf TypeOf location Is IFileLocation AndAlso location.Cast(Of IFileLocation).FileExtension = FileExtensions.metadata Then
                ' Metadata files store authorizations as an "Authorizations" property in their
                ' full text; other locations read an "Auth" header property from their config
                ' file.
                result = location.Cast(Of IFileLocation).TryReadAllText.TryReadProperty(Of IEnumerable(Of IAuthorization))("Authorizations", Nothing)
            Else

                result = location.ConfigFile.TryReadHeaderProperty(Of IEnumerable(Of IAuthorization))("Auth")

            End If

            ' A null result is cached as an empty list, but this call still returns the raw
            ' result, which may be Nothing.
            DicAuthorizations.AddOrUpdate(location.Localizator, result.EmptyIfNull().ToList)
            Return result
        End If
    End Function

    <Extension()>
    Public Function ConfigFile(location As ILocation) As IFileLocation
        ' A directory maps to its "directory.config" file and any other location is cast to a
        ' file, so non-file, non-directory inputs fail here.
        If TypeOf location Is IDirectoryLocation Then Return location.Cast(Of IDirectoryLocation).ConfigFile
        Return CType(location, IFileLocation)
    End Function

    <Extension()>
    Public Function ConfigFile(dir As IDirectoryLocation) As IFileLocation
        Return dir.Combine("directory.config")
    End Function


    <Extension> Public Function SaveLocally(location As IFileLocation, bytes As Byte()) As IO.FileInfo
        Dim uri As Uri = location.Localizator.TryToAbsoluteUri()
        Dim file As IO.FileInfo = location.Localizator.TryToFileINfo
        ' An absolute Uri's local file takes precedence over the direct file conversion; if
        ' neither resolves, nothing is written and Nothing is returned.
        If uri IsNot Nothing AndAlso uri.IsAbsolute Then
            file = uri.LocalFile
        End If
        If file IsNot Nothing Then
            file.WriteAllBytes(bytes)
            Return file
        End If
        Return Nothing
    End Function

    <Extension()>
    Public Function RelativePathFrom(location As ILocation, dir As IDirectoryLocation) As String
        ' Containment is a plain string-prefix test on Localizator; a location outside dir returns
        ' its full Localizator unchanged.
        If location.Localizator.StartsWith(dir.Localizator) Then
            Return location.Localizator.Substring(dir.Localizator.Length).TrimStartingSlash.ToWebSlashes
        Else
            Return location.Localizator
        End If
    End Function

    <Extension()>
    Public Function ParentDirectories(Location As ILocation) As IEnumerable(Of IDirectoryLocation)
        Dim parentDirectory = Location.ParentDirectory
        If parentDirectory IsNot Nothing Then
            ' Recurses to the top, so the list runs from the root down to the immediate parent.
            Return parentDirectory.ParentDirectories.EmptyIfNull.Concat({parentDirectory})
        End If
        Return {}
    End Function

    <Extension>
    Public Function ParentDirectoriesIncludingMe(dir As IDirectoryLocation) As IEnumerable(Of IDirectoryLocation)
        Return dir.ParentDirectories.Concat({dir})
    End Function

    <Extension()>
    Public Function IsContained(location As ILocation, dir As IDirectoryLocation) As Boolean
        Return location.Localizator.StartsWith(dir.Localizator)
    End Function

    <Extension()>
    Public Function IsEncrypted(location As IFileLocation) As Boolean
        ' Missing files report False without reading any header.
        If location.Exists() Then
            Return ExtensionesDeString.IsEncrypted(location.YamlHeader)
        End If
        Return False
    End Function

    <Extension>
    Public Iterator Function Authorizations(location As ILocation) As IEnumerable(Of IAuthorization)
        If location IsNot Nothing Then
            For Each item In location.ParentDirectory.Authorizations
                Yield item
            Next

            For Each all In location.OwnAuthorizations.EmptyIfNull
                Yield all
            Next
        End If

    End Function
End Module

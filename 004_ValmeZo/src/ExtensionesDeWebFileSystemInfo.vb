Imports System.IO
Imports System.Runtime.CompilerServices

''' <summary>
''' The files and folders of a site as the router sees them. Each page (.cxml, .md, .html) carries
''' its settings in its YAML header; a folder carries them in its "directory.config" file (route,
''' Auth, Variables, IsWebDirectory, IsResourcesDirectory...).
''' </summary>
Public Module ExtensionesDeWebFileSystemInfo

    Public Const DirectoryConfigFileName As String = "directory.config"

    ''' <summary>
    ''' The file that holds the header of fi: the file itself, or the "directory.config" of a
    ''' folder.
    ''' </summary>
    <Extension>
    Public Function HeaderFile(fi As FileSystemInfo) As FileInfo
        If TypeOf fi Is FileInfo Then Return DirectCast(fi, FileInfo)
        Return DirectCast(fi, DirectoryInfo).ConfigFile
    End Function

    <Extension>
    Public Function ConfigFile(dir As DirectoryInfo) As FileInfo
        Return New FileInfo(Path.Combine(dir.FullName, DirectoryConfigFileName))
    End Function

    ''' <summary>
    ''' Writes the item's properties to the header of the folder's "directory.config", where
    ''' OwnEngineContextHeader and EngineContextHeader read them back.
    ''' </summary>
    <Extension>
    Public Sub SaveObject(Of T)(dir As DirectoryInfo, item As T)
        Dim config As IFileLocation = New FileLocation(dir.ConfigFile)
        config.SaveObject(item)
    End Sub

    ''' <summary>
    ''' The header property name of fi converted to T; the default of T when there is no header,
    ''' no such property or it cannot be read.
    ''' </summary>
    <Extension>
    Public Function TryReadHeaderProperty(Of T)(fi As FileSystemInfo, name As String) As T
        If fi Is Nothing Then Return Nothing
        Return New FileLocation(fi.HeaderFile).TryReadHeaderProperty(Of T)(name)
    End Function

    <Extension>
    Public Function ReadHeaderProperty(Of T)(file As FileInfo, name As String) As T
        Return New FileLocation(file).ReadHeaderProperty(Of T)(name)
    End Function

    ''' <summary>
    ''' A folder whose header says IsWebDirectory: the root of a site, its routes relative to it.
    ''' </summary>
    <Extension>
    Public Function IsWebDirectory(fi As FileSystemInfo) As Boolean
        Return TypeOf fi Is DirectoryInfo AndAlso fi.TryReadHeaderProperty(Of Boolean)(NameOf(IsWebDirectory))
    End Function

    ''' <summary>
    ''' The nearest folder above fi that is a web directory; Nothing outside any site.
    ''' </summary>
    <Extension>
    Public Function WebDirectory(fi As FileSystemInfo) As DirectoryInfo
        Dim dir = If(TypeOf fi Is DirectoryInfo, DirectCast(fi, DirectoryInfo), DirectCast(fi, FileInfo).Directory)
        Do While dir IsNot Nothing
            If dir.IsWebDirectory Then Return dir
            dir = dir.Parent
        Loop
        Return Nothing
    End Function

    <Extension>
    Public Function IsCXML(file As FileInfo) As Boolean
        Return file IsNot Nothing AndAlso file.Extension.Equals(".cxml", StringComparison.OrdinalIgnoreCase)
    End Function

    <Extension>
    Public Function ReadContentWithoutYaml(file As FileInfo) As String
        Return IO.File.ReadAllText(file.FullName).RemoveYamlHeader
    End Function

    ''' <summary>
    ''' Like ReadContentWithoutYaml, but also while another process writes the file; Nothing when
    ''' the file does not exist.
    ''' </summary>
    <Extension>
    Public Function ReadContentWithoutYamlFast(file As FileInfo) As String
        Return file.TryReadAllTextFast()?.RemoveYamlHeader
    End Function

    ''' <summary>
    ''' The route a page or a resources folder (given by its "directory.config") offers: the
    ''' header's route, or for a page without one, its path below the web directory with the
    ''' extension .html. Nothing when the file is outside any site or its header cannot be read.
    ''' </summary>
    <Extension>
    Public Function GetRoute(file As FileInfo) As RouteFile
        If file Is Nothing OrElse Not file.Exists Then Return Nothing
        Dim isConfig = file.Name.Equals(DirectoryConfigFileName, StringComparison.OrdinalIgnoreCase)
        Dim owner As FileSystemInfo = If(isConfig, CType(file.Directory, FileSystemInfo), file)
        Dim route As New RouteFile With {
            .Auth = file.TryReadHeaderProperty(Of List(Of Authorization))(RouteFile.AuthKey),
            .Variables = file.TryReadHeaderProperty(Of ExpressionDictionary)(NameOf(RouteFile.Variables)),
            .OptionalVariables = file.TryReadHeaderProperty(Of ExpressionDictionary)(NameOf(RouteFile.OptionalVariables)),
            .Template = file.TryReadHeaderProperty(Of ComponentsLocation)(NameOf(RouteFile.Template)),
            .IsWebDirectory = owner.IsWebDirectory,
            .IsResourcesDirectory = owner.IsResourcesDirectory,
            .IsRoot = file.TryReadHeaderProperty(Of Boolean)(NameOf(RouteFile.IsRoot)),
            .DataContextVariables = file.TryReadHeaderProperty(Of IEnumerable(Of ISydadexConsulta))(NameOf(RouteFile.DataContextVariables))
        }
        Dim explicitRoute = file.TryReadHeaderProperty(Of String)(RouteFile.RouteKey)
        If Not String.IsNullOrWhiteSpace(explicitRoute) Then
            route.Route = explicitRoute.Trim.TrimStart("/"c)
            route.Handler = file
        ElseIf isConfig OrElse file.WebDirectory Is Nothing Then
            Return Nothing
        Else
            route.AutoRoute(file)
        End If
        Return route
    End Function

    ''' <summary>
    ''' The header of file as expressions; Nothing when it has none or it cannot be read.
    ''' </summary>
    <Extension>
    Public Function TrySydadexXmlHeader(file As FileInfo) As ExpressionDictionary
        Return New FileLocation(file).TrySydadexXmlHeader
    End Function

    ''' <summary>
    ''' The header of file as plain texts by key (quotes removed); empty without header.
    ''' </summary>
    <Extension>
    Public Function YamlDictionary(file As FileInfo) As StringDictionary(Of String)
        Dim header = If(file.Exists, file.YamlHeader, Nothing)
        If header Is Nothing Then Return New StringDictionary(Of String)
        Return header.YamlHeaderToYamlDictionary
    End Function

    ''' <summary>
    ''' The headers of files in one dictionary; files come nearest first, so the first file that
    ''' has a key gives its value.
    ''' </summary>
    <Extension>
    Public Function YamlDictionary(files As IEnumerable(Of FileInfo)) As StringDictionary(Of String)
        Dim result As New StringDictionary(Of String)
        For Each f In files
            For Each kv In f.YamlDictionary
                If Not result.ContainsKey(kv.Key) Then result.Add(kv.Key, kv.Value)
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' The JSON file read as T; the default of T when it does not exist or cannot be read (the
    ''' saved Calendas home page, for instance).
    ''' </summary>
    <Extension>
    Public Function TryJsonDeserialize(Of T)(file As FileInfo) As T
        If file Is Nothing OrElse Not file.Exists Then Return Nothing
        Return file.TryReadAllTextFast().TryJsonDeserialize(Of T)()
    End Function

    ''' <summary>
    ''' The header of file as expressions; Nothing when the file does not exist.
    ''' </summary>
    <Extension>
    Public Function SydadexXmlHeader(file As FileInfo) As ExpressionDictionary
        Return New FileLocation(file).SydadexXmlHeader
    End Function

    ''' <summary>
    ''' The header of file read as an object of type T (a deploy environment, for instance).
    ''' </summary>
    <Extension>
    Public Function SydadexXmlHeader(Of T)(file As FileInfo) As T
        Return New FileLocation(file).SydadexXmlHeader(Of T)()
    End Function

End Module

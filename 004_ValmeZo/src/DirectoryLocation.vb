' Exposes a DirectoryInfo through the IDirectoryLocation contract, so callers can navigate, list,
' create and delete directories without touching the file system types. Every navigation result is
' wrapped again: Combine hands back file locations, while CombineDirectory, ParentDirectory and
' GetDirectories hand back new DirectoryLocation instances. For serialization the wrapped
' DirectoryInfo itself is supplied through SerializeAs. All members except Drive dereference
' Directory, so an instance made with the parameterless constructor needs Directory assigned
' before use.
Imports System.IO
Imports Sydadex.Sql

<SDL("DIRECTORY LOCATION", SerializationModes.CustomSerialization)>
Public Class DirectoryLocation
    Implements IDirectoryLocation
    Implements ICustomSerialize

    <SerializeAsString>
    Public Property Directory As DirectoryInfo

    Public ReadOnly Property DirectoryName As String Implements IDirectoryLocation.DirectoryName
        Get
            Return Directory.Name
        End Get
    End Property

    Public ReadOnly Property Localizator As String Implements ILocation.Localizator
        Get
            Return Directory.FullName
        End Get
    End Property

    ''' <summary>
    ''' No drive information is tracked, so this is Nothing for every instance.
    ''' </summary>
    Public ReadOnly Property Drive As IDrive Implements IDirectoryLocation.Drive
        Get
            Return Nothing
        End Get
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Both path constructors convert their argument to a DirectoryInfo and chain to the
    ''' DirectoryInfo constructor, so Directory is set in a single place.
    ''' </summary>
    Public Sub New(path As String)
        Me.New(path.ToDirectoryInfo)
    End Sub

    Public Sub New(path As GenericPathString)
        Me.New(path.ConvertTo(Of DirectoryInfo))
    End Sub

    Public Sub New(dir As DirectoryInfo)
        Me.Directory = dir
    End Sub

    Public Sub Delete() Implements IDirectoryLocation.Delete
        ' The True argument makes the delete recursive, so files and subdirectories go with it.
        Directory.Delete(True)
    End Sub

    Public Function Exists() As Boolean Implements IDirectoryLocation.Exists
        Return Directory.ExistsNow
    End Function

    Public Function Combine(filePath As String) As IFileLocation Implements IDirectoryLocation.Combine
        Return Directory.Combine(filePath).ToFileLocation
    End Function

    Public Function CombineDirectory(directoryPath As String) As IDirectoryLocation Implements IDirectoryLocation.CombineDirectory
        Return New DirectoryLocation(Directory.CombineDirectory(directoryPath))
    End Function

    Public Sub Create() Implements IDirectoryLocation.Create
        Directory.Create
    End Sub

    Public Function ParentDirectory() As IDirectoryLocation Implements IDirectoryLocation.ParentDirectory
        ' At a root the parent is Nothing, and callers get Nothing instead of a wrapper around a
        ' null directory.
        If Directory.Parent Is Nothing Then Return Nothing

        Return New DirectoryLocation(Directory.Parent)
    End Function

    Public Function GetFiles(pattern As String, mode As SearchOption) As IEnumerable(Of IFileLocation) Implements IDirectoryLocation.GetFiles
        ' Starts from an empty sequence so that each comma-separated pattern's matches can be
        ' appended with Concat.
        Dim files As IEnumerable(Of IFileLocation) = {}
        ' A pattern string such as "*.txt, *.csv" becomes "*.txt" and " *.csv", and each part is
        ' trimmed before searching. A file matching two patterns appears twice, since the results
        ' are concatenated without removing duplicates.
        Dim patterns = pattern.Split(",", StringSplitOptions.None)

        For Each pat In patterns
            ' Each found file is turned into a path relative to this directory and passed back
            ' through Combine, so results are built the same way as caller-made file locations.
            files = files.Concat(Directory.GetFiles(pat.Trim(), mode).Select(Function([file]) Combine(Directory.RelativePath([file]))))
        Next

        ' Sorting by full path gives a stable order regardless of which pattern matched first.
        Return files.OrderBy(Function([file]) [file].Localizator)
    End Function

    Public Function GetDirectories() As IEnumerable(Of IDirectoryLocation) Implements IDirectoryLocation.GetDirectories
        ' Only immediate subdirectories are listed. The sequence is lazy, so wrappers are created
        ' each time it is enumerated.
        Return Directory.GetDirectories("*", SearchOption.TopDirectoryOnly).Select(Function(d) New DirectoryLocation(d))
    End Function

    Public Function GenerateAccessiblePath() As AccessiblePath Implements IDirectoryLocation.GenerateAccessiblePath
        ' The root entry has an empty path and is always allowed. The entries below it come from
        ' the directory's GetAccessiblePaths.
        Return New AccessiblePath With {
            .Path = String.Empty,
            .IsAllowed = True,
            .Items = Directory.GetAccessiblePaths
        }
    End Function

    Public Function SerializeAs() As Object Implements ICustomSerialize.SerializeAs
        Return Me.Directory
    End Function
End Class

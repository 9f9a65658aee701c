' Exposes a FileInfo through the IFileLocation contract for reading, writing, deleting and
' checking files, and supplies the FileInfo itself for serialization. Except for FileName, the
' members dereference File, so it must be set before use.
Imports System.IO
Imports Sydadex.Sql

<SDL("FILE LOCATION", SerializationModes.CustomSerialization)>
Public Class FileLocation
    Implements IFileLocation
    Implements ICustomSerialize

    Public Property File As FileInfo

    Public ReadOnly Property FileName As String Implements IFileLocation.FileName
        Get
            ' This is null-safe and gives Nothing when no file is set, while Localizator throws in
            ' that case.
            Return File?.Name
        End Get
    End Property

    Public ReadOnly Property Localizator As String Implements ILocation.Localizator
        Get
            Return File.FullName
        End Get
    End Property

    Public Property IsReadOnly As Boolean

    Public Sub New()

    End Sub

    Public Sub New(path As GenericPathString)
        Me.File = path.ConvertTo(Of FileInfo)
    End Sub

    Public Sub New(fileItem As FileInfo)
        Me.File = fileItem
    End Sub

    Public Function ReadAllBytes() As Byte() Implements IFileLocation.ReadAllBytes
        Return File.ReadAllBytes
    End Function

    Public Sub WriteBytes(bytes() As Byte) Implements IFileLocation.WriteBytes
        ' The parent directory is created first, so writing to a path whose folders do not exist
        ' yet still succeeds.
        File.ParentDirectory.CreateIfNotExists
        File.WriteBytes(bytes)
    End Sub

    Public Sub Delete() Implements IFileLocation.Delete
        File.EliminarArchivoSinPreguntar()
    End Sub

    Public Function Exists() As Boolean Implements IFileLocation.Exists
        Return File.ExistsNow
    End Function

    Public Function ParentDirectory() As IDirectoryLocation Implements IFileLocation.ParentDirectory
        Return File.Directory.ToLocation
    End Function

    Public Sub UpdateReadOnlyState() Implements IFileLocation.UpdateReadOnlyState
        ' A missing file counts as not read-only, so this never reads attributes of a file that is
        ' absent.
        Me.IsReadOnly = File.ExistsNow AndAlso File.IsReadOnly
    End Sub

    Public Function SerializeAs() As Object Implements ICustomSerialize.SerializeAs
        Return File
    End Function
End Class

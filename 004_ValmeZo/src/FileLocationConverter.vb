' Converts a location string into an IFileLocation, recomputed on each read of Convert. Text with
' a protocol becomes that URI's location. Any other text becomes a FileLocation from ToFileInfo,
' using BaseDirectory.
Imports Sydadex.Sql

Public Class FileLocationConverter
    Implements ITypeConverter(Of IFileLocation)
    Implements IFileSystemSerializer

    Public ReadOnly Property Convert As IFileLocation Implements ITypeConverter(Of IFileLocation).Convert
        Get
            ' An address of a drive (s3://bucket/key, github://owner.repo.branch/path) is that drive's file.
            Dim onDrive = If(New GenericPathString(Location).Protocol Is Nothing, Nothing, New Uri(Location).ToLocation)
            If onDrive IsNot Nothing Then Return onDrive
            ' Without a protocol, BaseDirectory is passed to ToFileInfo, so it should be set
            ' before Convert is read.
            Return New FileLocation(Location.ToFileInfo(BaseDirectory))
        End Get
    End Property

    Public Property BaseDirectory As GenericPathString Implements IFileSystemSerializer.BaseDirectory
    Public Property Location As String

    Sub New(location As String)
        Me.Location = location
    End Sub

End Class

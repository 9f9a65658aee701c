Imports Sydadex.Sql

Public Class FileLocationConverter
    Implements ITypeConverter(Of IFileLocation)
    Implements IFileSystemSerializer

    Public ReadOnly Property Convert As IFileLocation Implements ITypeConverter(Of IFileLocation).Convert
        Get
            ' Location is resolved against BaseDirectory on every read, so set BaseDirectory
            ' first; each read builds a new FileLocation.
            Return New FileLocation(Location.ToFileInfo(BaseDirectory))
        End Get
    End Property

    Public Property BaseDirectory As GenericPathString Implements IFileSystemSerializer.BaseDirectory
    Public Property Location As String

    Sub New(location As String)
        Me.Location = location
    End Sub

End Class

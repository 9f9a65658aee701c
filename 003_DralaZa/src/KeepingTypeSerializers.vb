' Wraps directory and file locations for deserialization. Each constructor turns its input (a
' generic path, an expression, a file or directory, or a URI) into a location held by the base
' CustomSerializer, and Deserialize hands back that stored item. Generic paths are dispatched on
' their protocol to local, GitHub or S3 location types. The file serializer can instead keep only
' a name from an expression and resolve it against BaseDirectory when Item is read.
Imports ValmeZo
Imports Sydadex.Sql

Public Class DirectoryLocationSerializer
    Inherits CustomSerializer(Of IDirectoryLocation)
    Implements IDeserializer

    Public Sub New(ByVal item As IDirectoryLocation)
        MyBase.New(item)
    End Sub

    Public Sub New(ByVal path As GenericPathString)
        MyBase.New(Convert(path))
    End Sub

    Public Sub New(ByVal expr As IExpression)
        MyBase.New(expr.Evaluate(Of IDirectoryLocation)())
    End Sub

    Sub New(ByVal item As IO.DirectoryInfo)
        MyBase.New(New DirectoryLocation(item))
    End Sub

    ''' <summary>
    ''' No protocol means a local directory. A protocol equal to the GitHub or s3 enum name picks
    ''' those stores, and any other protocol yields Nothing, which the constructor stores as the
    ''' item.
    ''' </summary>
    Private Shared Function Convert(ByVal path As GenericPathString) As IDirectoryLocation
        Select Case path.Protocol
            Case Nothing
                Return New DirectoryLocation(path)
            Case CustomProtocols.GitHub.ToString()
                Return New GitHubDirectoryLocation(path)
            Case CustomProtocols.s3.ToString()
                Return New AmazonS3DirectoryLocation(path)
            Case Else
                Return Nothing
        End Select
    End Function

    Public Overrides Function Serialize() As String
        Throw New NotImplementedException
    End Function

#Enable Warning BC40000 ' Type or member is obsolete

    Public Function Deserialize() As Object Implements IDeserializer.Deserialize
        Return Item
    End Function

#Enable Warning BC40000 ' Type or member is obsolete

End Class

Public Class FileLocationSerializer ' one field because many keeping proprs with IFileLocation can have values as subdir path
    Inherits CustomSerializer(Of IFileLocation)
    Implements IDeserializer
    Implements IFileSystemSerializer

    Public Sub New(ByVal path As GenericPathString)
        MyBase.New(Convert(path))
    End Sub

    Public Sub New(ByVal expr As IExpression)
        MyBase.New(Nothing)
        FullName = FullName
        ' A null expression, or one that is null, leaves FullName unset; otherwise only its
        ' constant value is kept, and a missing constant value also gives Nothing.
        If expr IsNot Nothing AndAlso Not expr.IsNull Then
            FullName = expr.ConstantValue?.ToString
        End If
    End Sub

    Public Sub New(ByVal file As IO.FileInfo)
        MyBase.New(New FileLocation(file))
    End Sub

    Public Sub New(ByVal uri As Uri)
        MyBase.New(New UriLocation(uri))
    End Sub


    Public Property BaseDirectory As GenericPathString Implements IFileSystemSerializer.BaseDirectory
    Private Property FullName As String

    Private Shared Function Convert(ByVal path As GenericPathString) As IFileLocation
        Select Case path.Protocol
            Case Nothing
                Return New FileLocation(path)
            Case CustomProtocols.GitHub.ToString()
                Return New GitHubFileLocation(path)
            Case CustomProtocols.s3.ToString()
                Return New AmazonS3FileLocation(path)
            Case Else
                Return Nothing
        End Select
    End Function

    Public Overrides Function Serialize() As String
        Throw New NotImplementedException
    End Function

    Public Function Deserialize() As Object Implements IDeserializer.Deserialize
        Return Item
    End Function

    Public Overrides Property Item As IFileLocation
        Get
            ' A location stored by a constructor wins. Otherwise a kept FullName is turned into a
            ' FileInfo relative to BaseDirectory on every read, so setting BaseDirectory after
            ' construction changes the result.
            If MyBase.Item Is Nothing And FullName IsNot Nothing Then
                Return New FileLocation(FullName.ToFileInfo(BaseDirectory))
            Else
                Return MyBase.Item
            End If
        End Get
        Set(value As IFileLocation)
            MyBase.Item = value
        End Set
    End Property
End Class

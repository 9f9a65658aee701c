Imports System.IO
Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' Uploads one release file, public-read (the updater and the setup download read it without
''' credentials), into a folder of the company bucket under its own name.
''' </summary>
Public Class SquirrelUploadS3Action
    Inherits DeployAction

    Public ReadOnly Property Location As AmazonS3DirectoryLocation
    Public ReadOnly Property File As FileInfo

    ''' <summary>
    ''' When set, a missing file (a release without delta package) is skipped instead of failing.
    ''' </summary>
    Public Property OnlyIfExists As Boolean

    Public Sub New(location As AmazonS3DirectoryLocation, file As FileInfo)
        Me.Location = location
        Me.File = file
    End Sub

    Public ReadOnly Property DestinationLocation As AmazonS3FileLocation
        Get
            Return DirectCast(Location.Combine(File.Name), AmazonS3FileLocation)
        End Get
    End Property

    Protected Overrides Sub InvokeDeploy(engine As EngineContext)
        File.Refresh()
        If OnlyIfExists AndAlso Not File.Exists Then
            Logger.WriteLine($"{File.Name}: not found, not uploaded")
            Return
        End If
        File.VerifyExistence()
        Dim destination = DestinationLocation
        Call New UploadToS3Action(File, destination.Path, destination.Bucket, UploadToS3Action.PublicReadACL).Execute(engine)
    End Sub

    Public Overrides Function ShortDescription() As String
        Return $"Upload: {File.Name}"
    End Function

End Class

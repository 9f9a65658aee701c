' Stores and fetches licence information as serialized text in one fixed S3 directory, with each
' licence in a file named by the MD5 of its licence key.
Imports ValmeZo
Imports Sydadex.Sql

Public MustInherit Class LicenceServer
    Implements IStatic

    Friend Shared ReadOnly ServerUri As New Uri("https://licences-bucket.s3.example/")
    Private Shared DirectoryLocation As New AmazonS3DirectoryLocation(ServerUri, True)

    Private Shared Function LicenceLocation(ByVal licenceKey As String) As IFileLocation
        ' Because the name comes only from the key, Upload and GetLicenceInformation use the same
        ' object for one key.
        Return DirectoryLocation.Combine(licenceKey.MD5)
    End Function

    Public Shared Sub Upload(ByVal licence As ILicenceInformation)
        Dim location = LicenceLocation(licence.LicenceKey)
        Dim json = licence.SydadexSerialize
        location.WriteText(json, Nothing)
    End Sub

    Public Shared Function GetLicenceInformation(ByVal licenceKey As String) As ILicenceInformation
        Return LicenceLocation(licenceKey).SydadexDeserialize(Of ILicenceInformation)()
    End Function

End Class

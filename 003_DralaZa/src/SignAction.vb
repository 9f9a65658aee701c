Imports System.IO
Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' Signs a file (executable, library or MSI) with a certificate of the machine's store, named by
''' its subject, through signtool (SHA-256 with an RFC 3161 timestamp), and checks the signature.
''' </summary>
Public Class SignAction
    Inherits DeployAction

    ''' <summary>
    ''' The RFC 3161 timestamp server signtool asks (also given to Squirrel's signing).
    ''' </summary>
    Public Shared Property TimestampServer As String = "http://timestamp.digicert.com"

    Public ReadOnly Property File As FileInfo
    Public ReadOnly Property CertificateName As String

    Public Sub New(file As FileInfo, certificateName As String)
        Me.File = file
        Me.CertificateName = certificateName
    End Sub

    Protected Overrides Sub InvokeDeploy(engine As EngineContext)
        If String.IsNullOrEmpty(CertificateName) Then Throw New NullReferenceException(NameOf(CertificateName))
        Dim signtool = DeployEnvironment.Signtool
        If signtool Is Nothing Then Throw New NullReferenceException("Signtool")
        signtool.VerifyExistence()
        File.VerifyExistence()
        signtool.Start({"sign",
                        "/n", CertificateName.EntrecomillaDoble,
                        "/fd", "sha256",
                        "/tr", TimestampServer,
                        "/td", "sha256",
                        File.FullName.EntrecomillaDoble}, engine)
        If Not File.IsSigned(engine) Then Throw New SydadexException($"{File.FullName}: the signature could not be verified")
    End Sub

    Public Overrides Function ShortDescription() As String
        Return $"Sign: {File.Name}"
    End Function

End Class

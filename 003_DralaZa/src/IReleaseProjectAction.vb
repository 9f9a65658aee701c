' Declares the settings one project release needs, from naming, mode and feed through project and
' configuration files to installer options, images, expiration and a local packages directory. It
' carries the SDL attribute "RELEASE PROJECT" and the Deploy category.
Imports System.IO

Imports Sydadex.Sql
Imports ValmeZo

<SDL("RELEASE PROJECT")>
<Category("Deploy")>
Friend Interface IReleaseProjectAction

    Property ReleaseName As String
    Property ReleaseTitle As String
    Property ReleaseMode As ReleaseMode
    Property NugetFeed As String
    Property IsInitialRelease As Boolean
    Property ProjectFile As FileInfo
    Property Architecture32 As Boolean
    Property CompanyConfiguration As FileInfo
    Property MachineWideMsi As Boolean
    Property UpgradeCode As String
    Property Keys As List(Of WixRegistryKey)
    Property ImmediateUpdate As Boolean
    Property DocumentExtensions As IEnumerable(Of DocumentExtension)
    Property WixBannerImage As FileInfo
    Property WixDialogImage As FileInfo
    Property ExpirationMonths As Integer
    Property LocalPackagesDirectory As DirectoryInfo

End Interface

' Builds an MSI installer for a released project with the WiX tools. It stages the optional banner
' and dialog images and the EULA beside the MSI, then builds a WixModel from the release settings.
' The model is written as a .wxs file, compiled by candle into a .wixobj and linked by light into
' the MSI. Every output sits in the MSI's directory and is named after MsiFile. Each stage deletes
' its old output and then checks that a new one exists, so a failed tool run raises CronoException
' instead of leaving an earlier file behind.
Imports System.IO
Imports ValmeZo
Imports Crono.Sql

Public Class CreateMsiAction
    Inherits DeployAction
    Private ReadOnly ReleaseAction As ReleaseProjectAction

    Public Sub New(item As ReleaseProjectAction)
        Me.ReleaseAction = item
    End Sub

    ''' <summary>
    ''' True only when a banner image is set and exists. A null WixBannerImage gives Nothing through
    ''' the ?. operator, and that becomes false rather than an exception.
    ''' </summary>
    Private ReadOnly Property HasBanner As Boolean
        Get
            Return (ReleaseAction.WixBannerImage?.Exists).ByDefaultFalse
        End Get
    End Property

    <Obsolete("La librería RazonEngine no es net Core")>
    Protected Overrides Sub InvokeDeploy(engine As Common.EngineContext)
        Dim msi_file = Me.MsiFile

        If HasBanner Then
            ' Copiar bitmaps y eliminar posible pre-existente
            Dim banner_bmp = msi_file.Directory.Combine("WixUIBannerBmp.jpg")
            Dim dialog_bmp = msi_file.Directory.Combine("WixUIDialogBmp.jpg")

            banner_bmp.DeleteIfExists()
            dialog_bmp.DeleteIfExists()

            ReleaseAction.WixBannerImage.CopyTo(banner_bmp)
            ReleaseAction.WixDialogImage.CopyTo(dialog_bmp)
        End If

        Dim licence As FileInfo = ReleaseAction.Config.EULA

        ' A defined, existing EULA is required. It is copied next to the MSI before the WiX tools
        ' run.
        If licence Is Nothing OrElse Not licence.Exists Then Throw New CronoException(Language.Literals.TheEulaParenthesesEndUserLicenseAgreementFileDoesNotExistsOrHasNotBeenDefined)

        licence.CopyToDirectory(msi_file.Directory)

        Dim wix_model As WixModel = Me.CreateWixModel

        If wix_model.Manufacturer.IsNullOrEmpty Then Throw New CronoException(Language.Literals.TheManofacturerOfTheMsiCompanyBetweenParenthesesHasNotBeenInformed)
        ' An executable is needed only when LaunchApplicationOnFinish is set. CreateWixModel
        ' always sets that flag to False, so models it builds pass this check.
        If wix_model.LaunchApplicationOnFinish And wix_model.Executable Is Nothing Then Throw New CronoException(Language.Literals.LaunchApplicationOnFinishWasNotReportedCorrectly)

        ' The intermediate files share the MSI's base name. For example, build\App.msi gives
        ' build\App.wxs here and build\App.wixobj below.
        Dim wxs_file = msi_file.Directory.Combine(Path.GetFileNameWithoutExtension(msi_file.Name) & ".wxs")
        Dim wxs_content = wix_model.XDocument.ToString

        wxs_file.DeleteIfExists()
        wxs_file.WriteText(wxs_content)

        If Not wxs_file.ExistsNow Then Throw New CronoException(Language.Literals.TheWxsFileHasNotBeenGenerated)

        Dim wixobj_file = msi_file.Directory.Combine(Path.GetFileNameWithoutExtension(msi_file.Name) & ".wixobj")

        wixobj_file.DeleteIfExists()

        ' The MSI is removed before the tools run, so the final existence check proves that light
        ' produced it in this run.
        msi_file.DeleteIfExists()

        ' Candle compiles the .wxs with the util and IIS extensions. Its output path, like the
        ' paths given to light, goes through EntrecomillaDoble before being passed as an argument.
        Me.DeployEnvironment.WixCandle.Start(wxs_file, {"-out", wixobj_file.FullName.EntrecomillaDoble, "-ext WixUtilExtension", "-ext WixIisExtension"}, engine)

        If Not wixobj_file.ExistsNow Then Throw New CronoException(Language.Literals.TheWixobjFileHasNotBeenGenerated)

        ' Light links the .wixobj into the MSI and also loads the UI extension.
        Me.DeployEnvironment.WixLight.Start({"-ext WixUIExtension",
                                         "-ext WixUtilExtension",
                                         "-ext WixIisExtension",
                                         wixobj_file.FullName.EntrecomillaDoble,
                                         "-out",
                                         msi_file.FullName.EntrecomillaDoble},
                                         engine)

        If Not msi_file.ExistsNow Then Throw New CronoException(Language.Literals.TheMsiFileHasNotBeenGenerated)
    End Sub

    Public ReadOnly Property MsiFile As FileInfo
        Get
            Return ReleaseAction.ProjectBuildDirectory.Combine(ReleaseAction.SetupName)
        End Get
    End Property

    Public Overrides Function ShortDescription() As String
        Return $"MSI: {Me.MsiFile.NiceName}"
    End Function

    ''' <summary>
    ''' Maps the release settings onto a new WixModel. For a 32-bit release the product name gets
    ''' "32" appended: a description of "Tool" becomes "Tool32". That name is then used as the
    ''' install directory name and, followed by the three-part version, as the product description.
    ''' </summary>
    Public Function CreateWixModel() As WixModel
        Dim release = ReleaseAction
        Dim wix_object As New WixModel

        Dim productName As String = release.Description

        If ReleaseAction.Architecture32 Then
            productName += "32"
        End If

        wix_object.ProductName = productName

        wix_object.Manufacturer = release.Project.Company
        wix_object.Version = release.Version.Version3
        wix_object.Comment = String.Format("{0}  is a registered trademark of Example Corp.", wix_object.ProductName)
        wix_object.ProductDescription = productName & " " & wix_object.Version
        wix_object.InstallDirName = productName
        wix_object.PerMachine = False
        wix_object.UpgradeCode = release.UpgradeCode
        wix_object.Keywords = release.UpgradeCode
        wix_object.DocumentExtensions = ReleaseAction.DocumentExtensions
        wix_object.TieneBitmapsWix = HasBanner
        ' This later assignment is the one that takes effect, so the model is per machine.
        wix_object.PerMachine = True

        If Not release.Keys Is Nothing Then wix_object.Keys.AddRange(release.Keys)

        wix_object.DirectoryInfo = release.OutputDirectory

        ' The install directory is rooted at the release's output directory and gets the fixed Id
        ' INSTALLDIR.
        wix_object.InstallDir = New WixDirectory(wix_object.DirectoryInfo, wix_object)
        wix_object.InstallDir.Id = "INSTALLDIR"
        wix_object.InstallDir.Name = wix_object.InstallDirName

        wix_object.LaunchApplicationOnFinish = False

        Return wix_object

    End Function
End Class

' Describes one project release as a deploy action: the caller sets its properties, then the
' release is validated and expanded into an ordered chain of sub-actions. CreateActions chooses
' the version (the given one or the next after the last release) and yields a build and sign step
' per target framework. It then yields a packaging and upload chain that depends on ReleaseMode,
' and finishes with a git tag, a database update and local/Firebase publishing. InvokeDeploy
' checks state, deletes stale outputs, fills UpdateInfo and runs SubActions. Name, directories, S3
' locations and file names are recomputed on every read from ReleaseName, ReleaseMode,
' Architecture32, Project and the company configuration, and many of them need Version to be set.
Imports ValmeZo
Imports Sydadex.Sql
Imports LNG = ValmeZo.Language.Literals

''' <summary>
''' Releases an individual project with Squirrel or NuGet
''' </summary>
Public Class ReleaseProjectAction
    Inherits DeployAction
    Implements IReleaseProjectAction, IDeployEvent

    ''' <summary>
    ''' Replaced by a fresh record on each InvokeDeploy run; it stays Nothing until then.
    ''' </summary>
    Public Overloads Property UpdateInfo As UpdateInfo

    ''' <summary>
    ''' Left at None, CreateActions throws before yielding anything.
    ''' </summary>
    Public Overloads Property ReleaseMode As ReleaseMode = ReleaseMode.None Implements IReleaseProjectAction.ReleaseMode

    ''' <summary>
    ''' When True, NextVersion uses a date-based version, LastReleasedVersion swallows lookup
    ''' errors, and VerifyInitialState skips the previous-version checks.
    ''' </summary>
    Public Overloads Property IsInitialRelease As Boolean Implements IReleaseProjectAction.IsInitialRelease

    ''' <summary>
    ''' Source URL of the Nuget feed
    ''' </summary>
    Public Overloads Property NugetFeed As String Implements IReleaseProjectAction.NugetFeed

    ''' <summary>
    ''' MSI UpgradeCode
    ''' </summary>
    Public Overloads Property UpgradeCode As String Implements IReleaseProjectAction.UpgradeCode

    ''' <summary>
    ''' Defines if the release should be installed with msi for the entire machine and not only for the current user when the ReleaseMode is MSI.
    ''' </summary>
    Public Overloads Property MachineWideMsi As Boolean = False Implements IReleaseProjectAction.MachineWideMsi

    ''' <summary>
    ''' Read only once, through Config, which caches the deserialized result.
    ''' </summary>
    Public Overloads Property CompanyConfiguration As IO.FileInfo Implements IReleaseProjectAction.CompanyConfiguration

    ''' <summary>
    ''' Additional keys to register in the setup MSI
    ''' </summary>
    Public Overloads Property Keys As New List(Of WixRegistryKey) Implements IReleaseProjectAction.Keys

    ''' <summary>
    ''' A custom release name to be used instead of the project name
    ''' </summary>
    Public Overloads Property ReleaseName As String Implements IReleaseProjectAction.ReleaseName

    ''' <summary>
    ''' A custom release title to replace the project description in the release
    ''' </summary>
    Public Overloads Property ReleaseTitle As String Implements IReleaseProjectAction.ReleaseTitle

    Public ReadOnly Property IsSquirrel As Boolean
        Get
            Return ReleaseMode = ReleaseMode.Squirrel
        End Get
    End Property

    ''' <summary>
    ''' Backing cache for Config; once filled, later changes to CompanyConfiguration are not picked
    ''' up.
    ''' </summary>
    Private _config As CompanyDeployConfiguration

    Public ReadOnly Property Config As CompanyDeployConfiguration
        Get
            If _config Is Nothing Then
                _config = CompanyConfiguration.SydadexDeserialize(Of CompanyDeployConfiguration)
            End If
            Return _config
        End Get
    End Property

    ''' <summary>
    ''' Root URI of the company bucket; InvariantSetupUri builds the version-less setup address on
    ''' it.
    ''' </summary>
    Public ReadOnly Property TargetUri As Uri
        Get
            Return AmazonDirectoryLocation.AbsoluteUri
        End Get
    End Property

    ''' <summary>
    ''' The release version. If not specify the next version based on the last release will be used.
    ''' </summary>
    Public Overloads Property Version As Version = Nothing

    Public ReadOnly Property AssemblyName As String
        Get
            Dim r As String = Project.AssemblyName
            ' Checked on every read, so a project whose assembly name is "My.App" or "My App"
            ' fails wherever AssemblyName is used (MSI setup name, dotnet tool manifest).
            If r.Contains(" ") Or r.Contains(".") Then
                Throw New SydadexException(LNG.TheAssemblyNameCannotContainSpacesNorDots)
            End If
            Return r
        End Get
    End Property

    Public ReadOnly Property NugetID As String
        Get
            Return Name
        End Get
    End Property

    ''' <summary>
    ''' Name keys the build directory, the S3 updates folder, the release database lookup and the
    ''' git tag. A set ReleaseName wins outright, with no suffixes. Otherwise project "Foo" gives
    ''' "Foo" for Squirrel 64-bit, "FooMSI" for MSI and "FooMSI32" for 32-bit MSI.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            If ReleaseName IsNot Nothing Then Return ReleaseName
            ' Nuget releases have no fallback and must set ReleaseName.
            If ReleaseMode = ReleaseMode.Nuget Then Throw New NullReferenceException("ReleaseName")
            Dim r As String = Project.Name
            If ReleaseMode = ReleaseMode.MSI Then r += ReleaseMode.MSI.ToString
            If Architecture32 Then r += "32"
            Return r
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            If ReleaseTitle Is Nothing Then
                Return Project.Description
            End If
            Return ReleaseTitle
        End Get
    End Property

    ''' <summary>
    ''' The first matching branch wins. A 32-bit Squirrel beta product gets "(x86)", not "(beta)",
    ''' and a Nuget release of the beta product gets "(beta)", not "(Nuget)".
    ''' </summary>
    Public ReadOnly Property FullDescription As String
        Get
            If ReleaseMode = ReleaseMode.Squirrel And Architecture32 Then
                Return String.Format("{0} (x86)", Description)
            ElseIf ReleaseMode = ReleaseMode.MSI Then
                Return String.Format("{0} (MSI)", Description)
            ElseIf SydadexProduct = SydadexProducts.Beta Then
                Return String.Format("{0} (beta)", Description)
            ElseIf ReleaseMode = ReleaseMode.Nuget Then
                Return String.Format("{0} (Nuget)", Description)
            Else
                Return Description
            End If
        End Get
    End Property

    Public ReadOnly Property CertificateName As String
        Get
            Return Config.CertificateName
        End Get
    End Property

    Private _ProjectFile As IO.FileInfo

    Public Overloads Property ProjectFile As IO.FileInfo Implements IReleaseProjectAction.ProjectFile
        Get
            Return _ProjectFile
        End Get
        Set(value As IO.FileInfo)
            _ProjectFile = value
            ' Setting the file replaces Project with a newly loaded VisualStudioProject, so any
            ' Project assigned earlier is discarded.
            Project = New VisualStudioProject(value)
        End Set
    End Property

    Public Overloads Property Project As VisualStudioProject

    Public Overloads Property Architecture32 As Boolean Implements IReleaseProjectAction.Architecture32

    Public ReadOnly Property ProjectBuildDirectory As IO.DirectoryInfo
        Get
            ' One directory per Name, so MSI, 32-bit and 64-bit releases of the same project build
            ' into separate folders.
            Return Config.BuildDirectory.CombineDirectory(Name)
        End Get
    End Property

    ''' <summary>
    ''' Runs at the start of InvokeDeploy. A non-initial release must have a previous version in the
    ''' database and a Version whose string differs from it; then the Nuget and Squirrel tools must
    ''' exist (whatever the mode) and the derived names and S3 locations must be non-Nothing.
    ''' </summary>
    Private Sub VerifyInitialState(engine As EngineContext)
        If IsInitialRelease Then
            If LastReleasedVersion IsNot Nothing Then
            End If
        Else
            If LastReleasedVersion Is Nothing Then
                Throw New SydadexException(LNG.CouldNotDetermineTheInitialVersion)
            End If
            ' Compared as strings, so the check depends on Version.ToString formatting both values
            ' alike.
            If Version.ToString = LastReleasedVersion.ToString Then
                Throw New SydadexException(String.Format(LNG.SomethingIsNotRightParameterBetweenParentheses, Version.ToString))
            End If
        End If

        DeployEnvironment.Nuget.VerifyExistence
        DeployEnvironment.Squirrel.VerifyExistence

        If Name Is Nothing Then Throw New NullReferenceException("Name")
        If Description Is Nothing Then Throw New NullReferenceException("Description")
        If UpdatesAmazonLocation Is Nothing Then Throw New NullReferenceException("UpdatesAmazonLocation")
        If AmazonDirectoryLocation Is Nothing Then Throw New NullReferenceException("AmazonDirectoryLocation")
    End Sub

    ''' <summary>
    ''' Initial release start time
    ''' </summary>
    Friend Property StartTime As Date Implements IDeployEvent.StartTime

    Friend Property InitialVersion As Version

    ''' <summary>
    ''' The checks run before anything is deleted, so a rejected release leaves the previous outputs
    ''' in place.
    ''' </summary>
    Protected Overrides Sub InvokeDeploy(engine As EngineContext)
        VerifyInitialState(engine)
        StartTime = Date.Now
        ' Captured before the release runs, so NeutralActionDescription can later mask the version
        ' being replaced.
        InitialVersion = LastReleasedVersion
        ' The output folder, nuspec and nupkg are removed so later steps cannot pick up files from
        ' an earlier run with the same Name.
        OutputDirectory.DeleteIfExists
        NugetSpecFile.DeleteIfExists
        NugetPackage.DeleteIfExists

        Dim updateInfo0 As New UpdateInfo
        updateInfo0.ReleaseName = Name
        ' The title joins Description and the display version, e.g. Description "Foo" and version
        ' display "1.2.3" give "Foo 1.2.3".
        updateInfo0.Name = String.Format("{0} {1}", Description, Version.DisplayString)
        updateInfo0.Version = Version
        updateInfo0.PublicationDate = Date.Now
        updateInfo0.UpdatesLocation = UpdatesUri?.ToString
        updateInfo0.ReleaseMode = ReleaseMode
        ' Starts ExpirationMonths (6 by default) after the current date and then passes through
        ' the Monday extension.
        updateInfo0.VersionExpirationDate = Date.Now.AddMonths(ExpirationMonths).Monday
        updateInfo0.ImmediateUpdate = ImmediateUpdate
        updateInfo0.Architecture = If(Architecture32, Architectures.x32, Architectures.X64)
        UpdateInfo = updateInfo0

        ' Success is logged only if all sub-actions return without throwing.
        SubActions.Execute(engine)
        Logger.WriteSuccess(LNG.ReleaseCompletedColon & " " & Name)
    End Sub

    Friend ReadOnly Property RemoteReleasesFile As IFileLocation
        Get
            ' Squirrel's RELEASES index inside this release's updates folder, e.g.
            ' "updates/Foo/RELEASES".
            Return UpdatesAmazonLocation.Combine("RELEASES")
        End Get
    End Property

    ''' <summary>
    ''' Calculate and return the next version based on the last version released. It uses the system date for the first release
    ''' </summary>
    Public Function NextVersion() As Version
        ' The first release has no history, so its version comes from the current date; later
        ' releases step from the database value.
        If IsInitialRelease Then
            Return Date.Now.Version
        End If
        Return LastReleasedVersion.NextVersion
    End Function

    Friend ReadOnly Property OutputDirectory As IO.DirectoryInfo
        Get
            Return ProjectBuildDirectory.CombineDirectory("output")
        End Get
    End Property

    Friend ReadOnly Property ReleasifyDirectory As IO.DirectoryInfo
        Get
            Return ProjectBuildDirectory.CombineDirectory("releasify")
        End Get
    End Property

    ''' <summary>
    ''' assemblyNames is a deferred query over r, so each Contains sees the projects added so far
    ''' and duplicates are skipped by AssemblyName. SkipNulls makes an unset Project yield an empty
    ''' list.
    ''' </summary>
    Public ReadOnly Property AllProjects As IEnumerable(Of VisualStudioProject)
        Get
            Dim r As New List(Of VisualStudioProject)
            Dim assemblyNames As IEnumerable(Of String) = r.Select(Function(i) i.AssemblyName)
            For Each i In Sydadex.Sql.ExtensionesDeEnumerable.SkipNulls({Project})
                If Not assemblyNames.Contains(i.AssemblyName) Then r.Add(i)
                For Each j In i.AllReferences
                    If Not assemblyNames.Contains(j.AssemblyName) Then
                        r.Add(j)
                    End If
                Next
            Next
            Return r
        End Get
    End Property

    ''' <summary>
    ''' Returns a .nuspec file for this project
    ''' </summary>
    Public ReadOnly Property NugetSpecFile As IO.FileInfo
        Get
            ' OutputDirectory.Parent is ProjectBuildDirectory, so the spec sits beside the output
            ' folder, e.g. <build>/Foo/Foo.nuspec.
            Return OutputDirectory.Parent.Combine(Name + ".nuspec")
        End Get
    End Property

    ''' <summary>
    ''' Returns project .nupkg file. The returned file does not exist unless you previously create it.
    ''' </summary>
    Public ReadOnly Property NugetPackage As IO.FileInfo
        Get
            ' Placed in the nuspec's folder and named from Name and Version.Version3, so Version
            ' must be set before this is read.
            Return NugetSpecFile.Directory.Combine($"{Name}.{Version.Version3}.nupkg")
        End Get
    End Property

    Public ReadOnly Property LastReleasedVersion As Version
        Get
            ' A missing release returns Nothing, which VerifyInitialState rejects unless
            ' IsInitialRelease is set; lookup exceptions are only swallowed for an initial release.
            Try
                Return Audit.GetLastReleaseItemFromDatabase(Name)?.SystemVersion
            Catch ex As Exception When IsInitialRelease
                Return Nothing
            End Try
        End Get
    End Property

    Public ReadOnly Property AmazonDirectoryLocation As AmazonS3DirectoryLocation
        Get
            ' A new location object is built from Config.AmazonBucket on every read.
            Return New AmazonS3DirectoryLocation(Config.AmazonBucket)
        End Get
    End Property

    Public ReadOnly Property UpdatesAmazonLocation As AmazonS3DirectoryLocation
        Get
            ' Per-release folder "updates/<Name>"; every upload step and the RELEASES file use it.
            Return AmazonDirectoryLocation.CombineDirectory("updates/" & Name)
        End Get
    End Property

    Public ReadOnly Property UpdatesUri As Uri
        Get
            Return UpdatesAmazonLocation.AbsoluteUri
        End Get
    End Property

    ''' <summary>
    ''' The Squirrel name uses Project.Name plus the "32" suffix, e.g.
    ''' "SetupFoo32-&lt;Version3&gt;.exe". The MSI name uses AssemblyName, which can throw. Other
    ''' modes return Nothing.
    ''' </summary>
    Public ReadOnly Property SetupName As String
        Get
            Dim arquitectura As String = If(Architecture = Architectures.x32, "32", "")
            If ReleaseMode = ReleaseMode.Squirrel Then
                Return String.Format("Setup{0}{1}-{2}.exe", Project.Name, arquitectura, Version.Version3).NoTranslate
            ElseIf ReleaseMode = ReleaseMode.MSI Then
                Return String.Format("{0}{1}-{2}-full.msi", AssemblyName, arquitectura, Version.Version3).NoTranslate
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Version-less setup address at the bucket root; CreateActions copies each uploaded setup
    ''' there, so the address always serves the latest one. Squirrel uses Name (which already ends
    ''' in "32" for 32-bit builds), and MSI uses Project.Name plus "32", e.g. "Foo32.msi".
    ''' </summary>
    Public ReadOnly Property InvariantSetupUri As Uri
        Get
            If ReleaseMode = ReleaseMode.Squirrel Then
                Return TargetUri.CombineUrl(String.Format("Setup{0}.exe", Name))
            ElseIf ReleaseMode = ReleaseMode.MSI Then
                Dim arquitectura As String = If(Architecture32, "32", "")
                Return TargetUri.CombineUrl(String.Format("{0}{1}.msi", Project.Name, arquitectura))
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The report reads Config (certificate), UpdatesUri and Description, so it needs the company
    ''' configuration and a non-Nothing Description; only Name and the setup URI are null-guarded.
    ''' </summary>
    Public ReadOnly Property Info As String
        Get
            Dim r As New Text.StringBuilder
            r.AppendLine(Name?.Underlined)
            r.AppendLine(String.Format("Target: {0}", Project.TargetFramework))
            r.AppendLine(String.Format("OutputType: {0}", Project.OutputType))
            If Project.TestProjectType IsNot Nothing Then r.AppendLine(String.Format("TestProjectType: {0}", Project.TestProjectType))
            r.AppendLine(String.Format("ReleaseMode: {0}", ReleaseMode))
            r.AppendLine(String.Format("AssemblyName: {0}", Project.AssemblyName))
            r.AppendLine(String.Format("AssemblyVersion: {0}", Project.AssemblyVersion))
            r.AppendLine(String.Format("ProductVersion: {0}", Project.ProductVersion))
            r.AppendLine(String.Format("FileVersion: {0}", Project.FileVersion))
            r.AppendLine(String.Format("RootNamespace: {0}", Project.RootNamespace))
            r.AppendLine(String.Format("Description: {0}", Description.EnUnaLinea))
            r.AppendLine(String.Format("FullDescription: {0}", FullDescription))
            r.AppendLine(String.Format("Product: {0}", Project.Product))
            r.AppendLine(String.Format("Title: {0}", Project.Title))
            r.AppendLine(String.Format("Company: {0}", Project.Company))
            r.AppendLine(String.Format("Copyright: {0}", Project.Copyright))
            r.AppendLine(String.Format("ApplicationIcon: {0}", Project.ApplicationIcon))
            r.AppendLine(String.Format("Certificate: {0}", CertificateName))
            r.AppendLine(String.Format("Setup: {0}", InvariantSetupUri?.ToString))
            r.AppendLine(String.Format("Updates: {0}", UpdatesUri.ToString))
            r.AppendLine(String.Format("Architecture32: {0}", ExtensionesDeObject_Sql.SydadexSerialize(Architecture32)))
            r.AppendLine(String.Format("ImmediateUpdate: {0}", ImmediateUpdate))
            r.AppendLine(String.Format("Type: {0}", Project.ProjectType.DescriptionAttribute))
            If Not Project.MainColor.IsNull Then r.AppendLine(String.Format("MainColor: {0}", Project.MainColor.Value.ToHex))
            If LocalPackagesDirectory IsNot Nothing Then
                r.AppendLine(String.Format("LocalPackagesDirectory: {0}", LocalPackagesDirectory))
            End If
            r.AppendLine("References:")
            For Each i As VisualStudioProject In Project.AllReferences
                r.AppendLine((String.Format("{0} ({1})", i.AssembyFileName, i.ProjectType.DescriptionAttribute)).Tabulado)
            Next
            r.AppendLine()
            Return r.ToString
        End Get
    End Property

    Public Overrides Function ShortDescription() As String
        ' Reads Version.DisplayString, so it fails before Version has been set.
        Return String.Format("Release {0} {1}", Name, Version.DisplayString)
    End Function

    Public ReadOnly Property Architecture As Architectures
        Get
            ' The same 32/64 mapping InvokeDeploy writes into UpdateInfo.Architecture.
            Return If(Architecture32, Architectures.x32, Architectures.X64)
        End Get
    End Property

    Public ReadOnly Property EventName As String Implements IDeployEvent.EventName
        Get
            ' Same text as ShortDescription without the "Release" prefix; used as the deploy event
            ' name.
            Return String.Format("{0} {1}", Name, Version.DisplayString)
        End Get
    End Property

    Public Overloads Property ImmediateUpdate As Boolean Implements IReleaseProjectAction.ImmediateUpdate

    Public Overloads Property DocumentExtensions As IEnumerable(Of DocumentExtension) Implements IReleaseProjectAction.DocumentExtensions

    Public Overloads Property WixBannerImage As IO.FileInfo Implements IReleaseProjectAction.WixBannerImage

    Public Overloads Property WixDialogImage As IO.FileInfo Implements IReleaseProjectAction.WixDialogImage

    ''' <summary>
    ''' Months added to the publication date to derive VersionExpirationDate.
    ''' </summary>
    Public Overloads Property ExpirationMonths As Integer = 6 Implements IReleaseProjectAction.ExpirationMonths

    Public Overloads Property LocalPackagesDirectory As IO.DirectoryInfo Implements IReleaseProjectAction.LocalPackagesDirectory

    ''' <summary>
    ''' Returns the action description replacing current version numbers x|x|x by X|X|X
    ''' </summary>
    Public Function NeutralActionDescription() As String
        ' The old version is masked as X0 first, then the new one as X1, both in its three-part
        ' form and its display form. With no InitialVersion, only the new version is masked.
        Dim r As String = ActionDescription
        If InitialVersion IsNot Nothing Then r = r.Replace(InitialVersion.DisplayString, "X0.X0.X0")
        Return r.
            Replace(Version.Version3, "X1.X1.X1").
            Replace(Version.DisplayString, "X1.X1.X1")
    End Function

    Public ReadOnly Property IsDotnetTool As Boolean
        Get
            ' A Nuget release of an executable project is packaged as a dotnet CLI tool.
            Return ReleaseMode = ReleaseMode.Nuget AndAlso Project.IsExecutable
        End Get
    End Property

    Public ReadOnly Property DotNetCliTool As XDocument
        Get
            If IsDotnetTool Then
                ' The command attributes start empty and are filled from AssemblyName, e.g. "Tool"
                ' gives Name="Tool" and EntryPoint="Tool.dll".
                Dim r As XElement = <DotNetCliTool Version="1">
                                        <Commands>
                                            <Command Name="" EntryPoint="" Runner="dotnet"/>
                                        </Commands>
                                    </DotNetCliTool>
                With r.GetDescendant("Command")
                    .SetAttributeValue("Name", AssemblyName)
                    .SetAttributeValue("EntryPoint", String.Format("{0}.dll", AssemblyName))
                End With
                Return New XDocument(r)
            End If
            ' Non-tool releases get no manifest.
            Return Nothing
        End Get

    End Property

    Public ReadOnly Property SydadexProduct As SydadexProducts
        Get
            Dim v As String = Project.Name
            ' Parsed from the project name; FullDescription uses it for the "(beta)" suffix.
            Dim r As SydadexProducts = v.ToEnum(Of SydadexProducts)()
            ' Returns 0 unless the project name is exactly the name of an SydadexProducts member.
            If r.ToString <> v Then Return SydadexProducts.None
            Return r
        End Get
    End Property

    ''' <summary>
    ''' An iterator, so these checks and the Version default run only when the sequence is first
    ''' enumerated. The order is fixed: version, build and sign, mode-specific packaging and upload,
    ''' then the common tag/database/publish tail.
    ''' </summary>
    Protected Overrides Iterator Function CreateActions() As IEnumerable(Of EngineAction)
        If ReleaseMode = ReleaseMode.None Then Throw New SydadexException(LNG.TheReleaseModeHasNotBeenSet)
        If ReleaseMode = ReleaseMode.MSI And UpgradeCode Is Nothing Then Throw New SydadexException(LNG.TheUpgradeCodeHasNotBeenSet)
        ' Only fills in a missing Version; a caller-supplied one is kept.
        If Version Is Nothing Then Version = NextVersion()

        Yield New SquirrelVersionAction(Me, Version)
        Dim currentDirectory As New List(Of IO.DirectoryInfo)
        currentDirectory.Add(Project.BuildDirectory)

        ''''''''''''COMPILE AND SIGN''''''''''''
        For Each framework In Project.TargetFrameworks
            ' One build per target framework; for executables, each build output is signed right
            ' after its build.
            Dim a As New MsBuildAction(Me, framework)
            Yield a
            If Project.IsExecutable Then
                Yield New SignAction(a.Output, CertificateName)
            End If
        Next
        ''''''''''''VERSION''''''''''''
        Yield New SquirrelVersionAction(Me, New Version(0, 0, 0, 0))
        ''''''''''''RELEASIFY or NUGET'''''''''''''''

        Dim releasify As New SquirrelReleasifyAction(Me)
        ' Nuget releases push the package to NugetFeed and register it using the releasify
        ' full-file name, without running releasify itself.
        If ReleaseMode = ReleaseMode.Nuget Then
            ''''''''NUGET'''''''''
            Dim fullFile = releasify.FullFile
            Yield New CreateNugetPackageAction(Me)
            Yield New NugetPushAction(NugetPackage, NugetFeed)
            Yield New SquirrelUploadReleasesAction(Me, NugetPackage, fullFile.Name)
        ElseIf ReleaseMode = ReleaseMode.SydadexPackage Then
            '''''''''Descargas''''''''''
            '''''''''Actualizaciones''''''''''
            Dim fullFile As IO.FileInfo = releasify.FullFile
            Yield New CreateNugetPackageAction(Me)
            ' The package is copied to the releasify full-file path, uploaded to the updates
            ' folder and registered, without running releasify.
            Yield New CopyAction(NugetPackage, fullFile)
            Yield New SquirrelUploadS3Action(UpdatesAmazonLocation, fullFile)
            Yield New SquirrelUploadReleasesAction(Me, fullFile)
        ElseIf ReleaseMode = ReleaseMode.Squirrel Then
            Dim installer As New CreateNugetPackageAction(Me)
            Yield installer
            ' Releasify runs after the package is created; its full, delta, RELEASES and setup
            ' files are then uploaded in that order.
            Yield releasify
            'Se realizan las release
            Yield New SquirrelUploadS3Action(UpdatesAmazonLocation, releasify.FullFile)
            ' OnlyIfExists lets the upload pass when releasify produced no delta file.
            Yield New SquirrelUploadS3Action(UpdatesAmazonLocation, releasify.DeltaFile) With {.OnlyIfExists = True}
            Yield New SquirrelUploadS3Action(UpdatesAmazonLocation, releasify.ReleasesFile)
            Dim uploadSetupAction As New SquirrelUploadS3Action(UpdatesAmazonLocation, releasify.SetupFile)
            Yield uploadSetupAction 'El archivo se sube al bucket
            ' Server-side copy of the versioned setup to the version-less InvariantSetupUri name
            ' in the same bucket.
            Yield New CopyFileFromS3ToS3Action With {.Bucket = Config.AmazonBucket, .SourcePath = uploadSetupAction.DestinationLocation.Path, .TargetPath = InvariantSetupUri.GetFilename}
        ElseIf ReleaseMode = ReleaseMode.MSI Then
            Dim msiAction As New CreateMsiAction(Me)
            ' Built before msiAction is yielded so that both refer to the same MsiFile path; the
            ' MSI is signed before it is uploaded.
            Dim uploadMsiAction As New SquirrelUploadS3Action(UpdatesAmazonLocation, msiAction.MsiFile)
            Yield msiAction
            Yield New SignAction(msiAction.MsiFile, CertificateName)
            Yield uploadMsiAction
            Yield New CopyFileFromS3ToS3Action With {.Bucket = Config.AmazonBucket, .SourcePath = uploadMsiAction.DestinationLocation.Path, .TargetPath = InvariantSetupUri.GetFilename}
            Yield New SquirrelUploadReleasesAction(Me, msiAction.MsiFile)
        Else
            ' Any mode without a branch stops the sequence here, before tagging or publishing.
            Throw New NotImplementedException
        End If

        ' Tags the project's directory with "<Name>-<display version>" after every upload for the
        ' mode has been yielded.
        Yield New CreateGitVersionTagAction(ProjectFile.Directory, String.Format("{0}-{1}", Name, Version.DisplayString))
        Yield New SquirrelUpdateDeploydatabase(Me, releasify)
        Yield New DeployToLocalPublicAction(Name)
        Yield New DeployFirebaseAction(SydadexDirectories.LocalPublicDirectory)
    End Function

End Class

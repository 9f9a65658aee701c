' Builds a NuGet package for a release by generating a nuspec XML from project and release
' settings, writing it to the release's spec file and running "nuget pack" on it. The NugetSpec
' property builds the package element with its metadata and files sections. TargetWithoutPlatform
' trims target framework names for dependency groups and package folder paths. InvokeDeploy needs
' DeployEnvironment's Nuget location set and the version string present in the generated text. It
' then confirms the expected package file exists after packing.
Imports ValmeZo
Imports Sydadex.Sql

Public Class CreateNugetPackageAction
    Inherits DeployAction
    Private ReadOnly Release As ReleaseProjectAction
    Public Sub New(release As ReleaseProjectAction)
        Me.Release = release
    End Sub
    Protected Overrides Sub InvokeDeploy(engine As EngineContext)
        Dim nuget = DeployEnvironment().Nuget
        Dim nugetSpecFile = Me.Release.NugetSpecFile
        ' A missing nuget location fails here, before the old spec or package file is deleted.
        If nuget Is Nothing Then Throw New NullReferenceException(Language.Literals.TheNugetDotExeLocationHasNotBeenSpecified)
        nuget.VerifyExistence()
        ' The old spec is removed first, so if NugetSpec throws below, no earlier spec is left in
        ' its place.
        nugetSpecFile.DeleteIfExists()
        Dim nuspecText = NugetSpec.ToString()
        ' The check searches the whole XML text for Version.ToString(), so a match anywhere in the
        ' document passes, not only in the version element.
        If Not nuspecText.Contains(Release.Version.ToString()) Then Throw New SydadexException(Language.Literals.NugetSpecDoesNotHaveTheExpectedFormat)
        nugetSpecFile.WriteText(nuspecText)
        Dim f = Release.NugetPackage
        f.DeleteIfExists()
        ' nuget pack writes its output to the current directory, so that is set to the expected
        ' package's folder before ExistsNow checks that the file appeared there.
        f.Directory.SetAsCurrent()
        nuget.Start($"pack {nugetSpecFile.FullName.EntrecomillaDoble()}", engine)
        If Not f.ExistsNow Then Throw New SydadexException(String.Format(Language.Literals.NotCreated, f.FullName))
    End Sub
    Public Overrides Function ShortDescription() As String
        Return String.Format(Language.Literals.NugetPackageColonParameter, Release.NugetPackage.Name)
    End Function
    Public ReadOnly Property NugetSpec As XDocument
        Get
            Dim project = Release.Project
            Dim config = Release.Config
            ' Names containing a space or a dot are rejected before any XML is built.
            If Release.AssemblyName.ContainsAny(" .") Then Throw New SydadexException(Language.Literals.TheAssemblyNameMustNotContainSpacesOrDots)
            Dim p As XElement
            Dim package = New XElement(XName.Get("package", "")) 'Quitar xmlns
            Dim metadata = package.AddElement(New XElement(XName.Get("metadata", "")))
            Dim files = package.AddElement(New XElement(XName.Get("files", "")))
            metadata.AddElement("id", Release.NugetID)
            metadata.AddElement("version", Release.Version.Version3())
            metadata.AddElement("authors", project.Company)
            metadata.AddElement("owners", project.Company)
            ' For example, a 32-bit release described as "Foo" gets the title "Foo 32", while the
            ' summary below keeps the plain description.
            Dim x32 As String = If(Release.Architecture = Architectures.x32, " 32", String.Empty)
            metadata.AddElement("title", Release.Description & x32)
            metadata.AddElementIfNotNull("description", project.Description)
            metadata.AddElementIfNotNull("releaseNotes", project.PackageReleaseNotes)
            metadata.AddElement("copyright", project.Copyright)
            metadata.AddElementIfNotNull("projectUrl", project.PackageProjectUrl)
            metadata.AddElement("requireLicenseAcceptance", "true")
            ' When the EULA file exists, a license element of type file names it, and a files
            ' entry copies it to the package root (empty target).
            If config.NugetEULA.Exists Then

                Dim license = New XElement(XName.Get("license", ""))
                license.Add(New XAttribute(XName.Get("type", ""), "file"))
                p = license
                p.AddText(config.NugetEULA.Name)
                metadata.AddElement(p)
                Dim eula = files.AddElement(New XElement(XName.Get("file", "")))
                eula.AddAttribute("src", config.NugetEULA.FullName)
                eula.AddAttribute("target", String.Empty)
            End If
            metadata.AddElement("summary", Release.Description)
            ' Only the last "/" segment names the icon, e.g. "assets/logo.png" gives "logo.png"; a
            ' null or empty PackageIcon skips the icon entirely.
            Dim iconName = project.PackageIcon?.Split("/").Last.NullIfEmpty
            If iconName IsNot Nothing Then
                metadata.AddElement("icon", iconName)
                ' The icon source is looked up under the first target framework's output folder,
                ' combined with the full PackageIcon path.
                Dim iconRelease As IO.FileInfo = Release.OutputDirectory.CombineDirectory(project.TargetFrameworks.First).Combine(project.PackageIcon)
                Dim icon = files.AddElement(New XElement(XName.Get("file", "")))
                icon.AddAttribute("src", iconRelease.FullName)
                icon.AddAttribute("target", String.Empty)
            End If
            ' Only executable projects in Tool release mode are marked with the DotnetTool package
            ' type.
            If project.IsExecutable And Release.ReleaseMode = ReleaseMode.Tool Then
                metadata.AddElement(New XElement(XName.Get("packageTypes", ""),
                    New XElement(XName.Get("packageType", ""),
                    New XAttribute(XName.Get("name", ""), "DotnetTool"))))
            End If
            ' Libraries get one dependency group per target framework, each listing every package
            ' reference with the same versions.
            If Not project.IsExecutable Then
                Dim dependencies = metadata.AddElement(New XElement(XName.Get("dependencies", "")))
                For Each target In project.TargetFrameworks
                    Dim group = dependencies.AddElement(New XElement(XName.Get("group", "")))
                    group.AddAttribute("targetFramework", Me.TargetWithoutPlatform(target))
                    For Each pack In project.AllPackageReferences
                        Dim dependency = group.AddElement(New XElement(XName.Get("dependency", "")))
                        dependency.AddAttribute("id", pack.Name)
                        dependency.AddAttribute("version", pack.Version)
                    Next
                Next
            End If
            If project.RepositoryUrl IsNot Nothing Then
                Dim e = metadata.AddElement("repository")
                e.AddAttribute("type", project.RepositoryType)
                e.AddAttribute("url", project.RepositoryUrl)
            End If
            For Each t In project.TargetFrameworks
                Dim element = files.AddElement(New XElement(XName.Get("file", "")))
                Dim directory = Release.OutputDirectory.CombineDirectory(t)
                ' The trailing "\**" includes everything under the target's output folder
                ' recursively.
                element.AddAttribute("src", directory.FullName.TrimEnd("\"c) & "\**")
                Dim path As String
                ' A CLI tool goes to tools\<tfm>\any\, while a Squirrel release always goes to
                ' lib\net45\ whatever the target; otherwise it goes to lib\<tfm>\.
                If Release.DotNetCliTool IsNot Nothing Then
                    path = "tools\" & Me.TargetWithoutPlatform(t) & "\any\"
                ElseIf Release.IsSquirrel Then
                    path = "lib\net45\"
                Else
                    path = $"lib\{Me.TargetWithoutPlatform(t)}\"
                End If
                element.AddAttribute("target", path)
            Next
            Return package.ToXDocument()
        End Get
    End Property
    ''' <summary>
    ''' For example, "net6.0-windows" becomes "net6.0", and a name without a hyphen is returned
    ''' unchanged.
    ''' </summary>
    Public Function TargetWithoutPlatform(target As String) As String
        Return target.Split("-").First
    End Function
End Class

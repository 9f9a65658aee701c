Imports System.IO
Imports System.Text
Imports System.Xml.Linq
Imports DralaZa
Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' The release jobs of 003 that the other part of this class leaves out: GitHubDrive read/write
''' against the GitHub API stand-in, S3 locations through the SDL serializer (and the location
''' serializers for s3:// addresses), SES mail found by the setting the S3 client reads, and the npm
''' version step. A part of ReleaseJobsTests, so that it shares its services (one moto_server and
''' one GitHub API stand-in, whose addresses are process-wide settings) and its temp folder. The
''' build steps are in ReleaseJobsBuildStepsTests below.
''' </summary>
Partial Public Class ReleaseJobsTests

    <Fact>
    Public Sub GitHubDriveWritesAndReadsFiles()
        Assert.NotNull(Services.GitHubUrl) ' starts the GitHub API stand-in on first use
        ' A github:// address gives the drive (owner.repository.branch) and the file in it.
        Dim location = Assert.IsType(Of GitHubFileLocation)(New Uri($"github://acme.site{Guid.NewGuid:N}.main/docs/readme.md").ToLocation)
        location.GitHub.UseDefaultCredentials = False
        location.GitHub.Credentials = New GitHubToken(ReleaseServices.Token)
        Assert.Equal("docs/readme.md", location.Path)
        Assert.False(location.Exists)

        location.WriteText("# Release 1.2")
        Assert.True(location.Exists)
        Assert.Equal("# Release 1.2", Encoding.UTF8.GetString(location.ReadAllBytes))

        ' Bytes go through the git data API (blob, tree, commit, branch update).
        location.WriteBytes(Encoding.UTF8.GetBytes("# Release 1.3"))
        Assert.Equal("# Release 1.3", Encoding.UTF8.GetString(location.ReadAllBytes))
        DirectCast(location.ParentDirectory.Combine("notes.txt"), GitHubFileLocation).WriteText("notes")
        Dim names = location.ParentDirectory.GetFiles("*", SearchOption.AllDirectories).Select(Function(f) DirectCast(f, GitHubFileLocation).Path).OrderBy(Function(p) p).ToList
        Assert.Equal({"docs/notes.txt", "docs/readme.md"}, names)

        location.Delete()
        Assert.False(location.Exists)
        Assert.False(location.GitHub.Exists(location))
    End Sub

    <Fact>
    Public Sub S3LocationsAreWrittenToSdlAndReadBack()
        Assert.NotNull(Services.AwsUrl) ' starts moto_server on first use
        Dim bucket As New AmazonS3Bucket($"release-{Guid.NewGuid:N}") With {.Credentials = Services.Key}
        Dim file As IFileLocation = bucket.CreateFileLocation("updates/Tool/RELEASES")

        Dim text = file.SydadexSerialize
        Assert.StartsWith("AMAZON S3 LOCATION", text)
        Dim back = Assert.IsType(Of AmazonS3FileLocation)(text.SydadexDeserialize(Of IFileLocation)())
        Assert.Equal(file.Localizator, back.Localizator)
        Assert.Equal(bucket.BucketName, back.Bucket.BucketName)

        Dim folder As IDirectoryLocation = New AmazonS3DirectoryLocation(bucket, "updates/Tool")
        Dim folderBack = Assert.IsType(Of AmazonS3DirectoryLocation)(folder.SydadexSerialize.SydadexDeserialize(Of IDirectoryLocation)())
        Assert.Equal("updates/Tool/", folderBack.Path)
        Assert.Equal(bucket.BucketName, folderBack.Bucket.BucketName)

        ' A plain s3:// address where a location is expected goes through the location serializers.
        Dim fromAddress = Assert.IsType(Of AmazonS3FileLocation)($"'s3://{bucket.BucketName}/updates/Tool/RELEASES'".SydadexDeserialize(Of IFileLocation)())
        Assert.Equal(bucket.BucketName, fromAddress.Bucket.BucketName)
        Assert.Equal("updates/Tool/RELEASES", fromAddress.Path.TrimStart("/"c))
        Dim dirFromAddress = Assert.IsType(Of AmazonS3DirectoryLocation)($"'s3://{bucket.BucketName}/updates/Tool/'".SydadexDeserialize(Of IDirectoryLocation)())
        Assert.Equal("updates/Tool/", dirFromAddress.Path)
    End Sub

    <Fact>
    Public Sub SesMailFollowsTheAmazonServiceSetting()
        Assert.NotNull(Services.AwsUrl) ' starts moto_server on first use
        Services.Ses("Action", "VerifyDomainIdentity", "Domain", "notify.example")
        ' Only the setting the S3 client reads (SYDADEX_AWS_SERVICE_URL) tells where SES is.
        Dim sesUrl = Environment.GetEnvironmentVariable("AWS_ENDPOINT_URL_SES")
        Environment.SetEnvironmentVariable("AWS_ENDPOINT_URL_SES", Nothing)
        Try
            Dim sentBefore = SentLast24Hours()
            Dim message As New Net.Mail.MailMessage With {.From = New Net.Mail.MailAddress("release@notify.example", "Release"), .Subject = "Release 1.3", .Body = "Done"}
            message.To.Add("team@example.com")
            Dim mail As New AmazonSimpleMailAction With {.Key = Services.Key, .Message = message}
            Engine().Execute(mail)
            Assert.Null(mail.Exception)
            Assert.Equal(sentBefore + 1, SentLast24Hours())
        Finally
            Environment.SetEnvironmentVariable("AWS_ENDPOINT_URL_SES", sesUrl)
        End Try
    End Sub

    <Fact>
    Public Sub NpmBuildStepsThePackageVersion()
        Dim app = Directory.CreateDirectory(Path.Combine(Work.FullName, "web"))
        NewFile("web/package.json", "{" & vbLf & "  ""name"": ""site""," & vbLf & "  ""version"": ""1.4.9""," & vbLf & "  ""scripts"": { ""build"": ""vite build"" }" & vbLf & "}" & vbLf)
        Dim action As New NpmBuildAction With {.Directory = app}
        Assert.Equal(New Version(1, 4, 9), action.Package.Version)

        NpmBuildAction.StepVersion(action.Package)
        Dim json = Text.Json.Nodes.JsonNode.Parse(IO.File.ReadAllText(Path.Combine(app.FullName, "package.json")))
        Assert.Equal("1.4.10", json("version").GetValue(Of String))
        Assert.Equal("vite build", json("scripts")("build").GetValue(Of String))
        Assert.Equal(New Version(1, 4, 10), action.Package.Version)
    End Sub

End Class

<CollectionDefinition(ReleaseJobsBuildStepsTests.DeployEnvironment, DisableParallelization:=True)>
Public Class DeployEnvironmentCollection
End Class

''' <summary>
''' The build steps of a release on a tiny project the tests write: MSBuild (the .NET SDK's) builds it
''' for real; the nuspec and the WiX source are checked as XML; signtool, candle/light, nuget.exe and
''' Squirrel.exe (Windows only) are small scripts that write their command line to commands.txt and
''' the files the step waits for. The program reads the tools' paths from the machine's deploy
''' environment ({git:TelviZo}/deploy/COMPUTER.enviroment.txt in the user's documents): the tests
''' point the documents (HOME) at their folder, in a collection that runs alone. A whole release, with
''' moto_server for S3, records itself in the deploy database that environment names.
''' </summary>
<Collection(ReleaseJobsBuildStepsTests.DeployEnvironment)>
Public Class ReleaseJobsBuildStepsTests
    Implements IDisposable

    Public Const DeployEnvironment As String = "Deploy environment"
    Public Const Certificate As String = "Acme Code Signing"

    Private ReadOnly Work As DirectoryInfo = Directory.CreateTempSubdirectory("release-build-")
    Private ReadOnly OldHome As String = Environment.GetEnvironmentVariable("HOME")
    Private ReadOnly OldDirectory As String = Environment.CurrentDirectory
    Private ReadOnly Commands As FileInfo

    Public Sub New()
        Commands = New FileInfo(Path.Combine(Work.FullName, "commands.txt"))
        Dim tools = Work.CreateSubdirectory("tools")
        Dim recorder = "#!/bin/sh" & vbLf &
            $"echo ""$(basename ""$0"") $*"" >> '{Commands.FullName}'" & vbLf &
            "prev=" & vbLf &
            "for a in ""$@""; do" & vbLf &
            "  case ""$prev"" in -out) echo built > ""$a"";; --releaseDir) dir=""$a"";; --releasify) pkg=""$a"";; esac" & vbLf &
            "  prev=""$a""" & vbLf &
            "done" & vbLf &
            "case ""$(basename ""$0"") $1"" in" & vbLf &
            "  ""signtool verify"") echo ""Successfully verified: $3"";;" & vbLf &
            "  ""nuget pack"") id=$(sed -n 's:.*<id>\(.*\)</id>.*:\1:p' ""$2""); v=$(sed -n 's:.*<version>\(.*\)</version>.*:\1:p' ""$2""); echo nupkg > ""$id.$v.nupkg"";;" & vbLf &
            "  ""Squirrel --releasify"") b=$(basename ""$pkg"" .nupkg); id=${b%%.[0-9]*}; echo full > ""$dir/$id-${b#$id.}-full.nupkg""; echo releases > ""$dir/RELEASES""; echo setup > ""$dir/Setup.exe"";;" & vbLf &
            "esac" & vbLf
        Dim paths As New Dictionary(Of String, String)
        For Each tool In {"Msbuild:msbuild", "Signtool:signtool", "WixCandle:candle", "WixLight:light", "Nuget:nuget", "Squirrel:Squirrel"}
            Dim name = tool.Split(":"c)
            Dim file = Path.Combine(tools.FullName, name(1))
            ' MSBuild here is the one of the .NET SDK; the others only record what they are asked (all write their command line).
            IO.File.WriteAllText(file, If(name(1) = "msbuild", "#!/bin/sh" & vbLf & $"echo ""msbuild $*"" >> '{Commands.FullName}'" & vbLf & "exec ""${DOTNET_HOST_PATH:-dotnet}"" msbuild ""$@""" & vbLf, recorder))
            IO.File.SetUnixFileMode(file, UnixFileMode.UserRead Or UnixFileMode.UserWrite Or UnixFileMode.UserExecute)
            paths(name(0)) = file
        Next
        Environment.SetEnvironmentVariable("HOME", Work.FullName)
        Dim documents = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments, Environment.SpecialFolderOption.DoNotVerify)
        Dim deploy = Directory.CreateDirectory(Path.Combine(documents, "GitHub", "TelviZo", "deploy"))
        IO.File.WriteAllText(Path.Combine(deploy.FullName, Environment.MachineName & ".enviroment.txt"),
                             "---" & vbLf & String.Join(vbLf, paths.Select(Function(t) $"{t.Key}='{t.Value}'")) & vbLf & "---" & vbLf)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("HOME", OldHome)
        Environment.CurrentDirectory = OldDirectory
        Work.Delete(True)
    End Sub

    Private Function NewFile(relativePath As String, text As String) As FileInfo
        Dim file = New FileInfo(Path.Combine(Work.FullName, relativePath))
        file.Directory.Create()
        IO.File.WriteAllText(file.FullName, text)
        Return file
    End Function

    Private Function CommandLines() As List(Of String)
        Return IO.File.ReadAllLines(Commands.FullName).ToList
    End Function

    ''' <summary>
    ''' A release of src/Tool/Tool.csproj (version 1.2.3) with the company's settings written in SDL
    ''' as a user keeps them: builds under build/, EULAs, bucket, certificate.
    ''' </summary>
    Private Function NewRelease(Of T As {ReleaseProjectAction, New})(mode As ReleaseMode, Optional outputType As String = "Library", Optional packages As String = "") As T
        Dim project = NewFile("src/Tool/Tool.csproj",
            "<Project Sdk=""Microsoft.NET.Sdk"">" & vbLf &
            "  <PropertyGroup>" & vbLf &
            "    <TargetFramework>net10.0</TargetFramework>" & vbLf &
            $"    <OutputType>{outputType}</OutputType>" & vbLf &
            "    <AssemblyName>Tool</AssemblyName>" & vbLf &
            "    <Company>Acme</Company>" & vbLf &
            "    <Description>Tool for tests</Description>" & vbLf &
            "    <Copyright>(c) Acme</Copyright>" & vbLf &
            "  </PropertyGroup>" & vbLf &
            $"  <ItemGroup>{packages}</ItemGroup>" & vbLf &
            "</Project>" & vbLf)
        NewFile("src/Tool/Greeting.cs", "namespace Tool; public static class Greeting { public static string Text => ""Hello""; }" & vbLf)
        Dim company As New CompanyDeployConfiguration With {
            .BucketName = "acme-releases", .CertificateName = Certificate, .BuildDirectory = Work.CreateSubdirectory("build"),
            .EULA = NewFile("eula.rtf", "{\rtf1 EULA}"), .NugetEULA = NewFile("EULA.txt", "EULA")}
        Dim release As New T With {.ReleaseMode = mode, .ProjectFile = project, .CompanyConfiguration = NewFile("company.sdl", company.SydadexSerialize),
                                   .Version = New Version(1, 2, 3), .UpgradeCode = "6f1a2b3c-0d4e-4f50-8a61-7b8c9d0e1f23"}
        Return release
    End Function

    <Fact>
    Public Sub MsBuildStepBuildsTheProject()
        Dim release = NewRelease(Of ReleaseProjectAction)(ReleaseMode.Squirrel)
        release.UpdateInfo = New UpdateInfo With {.ReleaseName = release.Name, .Version = release.Version, .ReleaseMode = release.ReleaseMode}
        ' The project is restored, as on the developer's machine before a release.
        Using restore = Process.Start(New ProcessStartInfo(If(Environment.GetEnvironmentVariable("DOTNET_HOST_PATH"), "dotnet"), $"restore ""{release.ProjectFile.FullName}""") With {.UseShellExecute = False})
            restore.WaitForExit()
            Assert.Equal(0, restore.ExitCode)
        End Using
        Dim build = New MsBuildAction(release, "net10.0")

        Dim engine As New EngineContext
        engine.Execute(build)
        Assert.Null(build.Exception)
        Dim output = build.OutDirectory
        Assert.Equal(Path.Combine(Work.FullName, "build", "Tool", "output", "net10.0"), output.FullName.TrimEnd(Path.DirectorySeparatorChar))
        Assert.True(build.Output.Exists)
        Assert.Equal("Tool.dll", build.Output.Name)
        Assert.True(IO.File.Exists(Path.Combine(output.FullName, "Tool.files")))
        Assert.Contains("1.2.3", IO.File.ReadAllText(Path.Combine(output.FullName, "UPDATES")))
        Assert.Empty(output.GetFiles("*.pdb", SearchOption.AllDirectories))
        ' A project that is not one of the .NET Core targets the step knows goes to MSBuild, clean and build in Release.
        Assert.Equal($"msbuild {release.ProjectFile.FullName} /p:OutDir={output.FullName} /t:clean,build /p:Configuration=Release /p:Platform=AnyCPU " &
                     "/p:AllowedReferenceRelatedFileExtensions=None /p:DocumentationFile='' /p:GenerateDocumentation=false /p:BuildProjectReferences=true /p:DebugSymbols=false /p:DebugType=None",
                     CommandLines.Single)
    End Sub

    <Fact>
    Public Sub NugetSpecAndPack()
        Dim release = NewRelease(Of ReleaseProjectAction)(ReleaseMode.SydadexPackage, packages:="<PackageReference Include=""Markdig"" Version=""1.6.0"" />")
        Dim pack As New CreateNugetPackageAction(release)
        Dim spec = XDocument.Parse(pack.NugetSpec.ToString)
        Dim meta = spec.Root.Element("metadata")
        Assert.Equal("package", spec.Root.Name.LocalName)
        Assert.Equal("Tool", meta.Element("id").Value)
        Assert.Equal("1.2.3", meta.Element("version").Value)
        Assert.Equal("Acme", meta.Element("authors").Value)
        Assert.Equal("Tool for tests", meta.Element("title").Value)
        Assert.Equal("EULA.txt", meta.Element("license").Value)
        Dim group = meta.Element("dependencies").Element("group")
        Assert.Equal("net10.0", group.Attribute("targetFramework").Value)
        Assert.Equal("Markdig", group.Element("dependency").Attribute("id").Value)
        Dim libFiles = spec.Root.Element("files").Elements("file").Single(Function(f) f.Attribute("target").Value.StartsWith("lib"))
        Assert.Equal("lib\net10.0\", libFiles.Attribute("target").Value)
        Assert.EndsWith("net10.0\**", libFiles.Attribute("src").Value)

        ' nuget pack runs on the spec written next to the output folder and leaves the package there.
        Call New EngineContext().Execute(pack)
        Assert.Null(pack.Exception)
        Assert.True(release.NugetSpecFile.Exists)
        Assert.Equal("Tool", XDocument.Load(release.NugetSpecFile.FullName).Root.Element("metadata").Element("id").Value)
        Assert.True(release.NugetPackage.Exists)
        Assert.Equal($"nuget pack {release.NugetSpecFile.FullName}", CommandLines.Single)
    End Sub

    <Fact>
    Public Sub WixSourceAndMsiCommands()
        Dim release = NewRelease(Of ReleaseMsiAction)(ReleaseMode.MSI, "Exe")
        Dim output = Directory.CreateDirectory(Path.Combine(Work.FullName, "build", "ToolMSI", "output"))
        NewFile("build/ToolMSI/output/Tool.exe", "exe")
        NewFile("build/ToolMSI/output/Tool.dll", "dll")
        NewFile("build/ToolMSI/output/es/Tool.resources.dll", "resources")
        Dim msi As New CreateMsiAction(release)
        Assert.Equal("Tool-1.2.3-full.msi", msi.MsiFile.Name)

        Call New EngineContext().Execute(msi)
        Assert.Null(msi.Exception)
        ' The WiX source written for candle, as XML.
        Dim wxs = XDocument.Load(Path.Combine(msi.MsiFile.DirectoryName, "Tool-1.2.3-full.wxs"))
        Dim wi As XNamespace = "http://schemas.microsoft.com/wix/2006/wi"
        Dim product = wxs.Root.Element(wi + "Product")
        Assert.Equal("Tool for tests", product.Attribute("Name").Value)
        Assert.Equal("1.2.3", product.Attribute("Version").Value)
        Assert.Equal("Acme", product.Attribute("Manufacturer").Value)
        Assert.Equal(release.UpgradeCode, product.Attribute("UpgradeCode").Value)
        Dim installDir = product.Descendants(wi + "Directory").Single(Function(d) d.Attribute("Id").Value = "INSTALLDIR")
        Assert.Equal("es", installDir.Element(wi + "Directory").Attribute("Name").Value)
        Dim files = product.Descendants(wi + "File").Select(Function(f) f.Attribute("Source").Value).OrderBy(Function(f) f).ToList
        Assert.Equal(output.GetFiles("*", SearchOption.AllDirectories).Select(Function(f) f.FullName).OrderBy(Function(f) f), files)
        Dim components = product.Descendants(wi + "Component").Select(Function(c) c.Attribute("Id").Value).ToList
        Assert.All(product.Element(wi + "Feature").Elements(wi + "ComponentRef"), Sub(r) Assert.Contains(r.Attribute("Id").Value, components))
        ' The start menu folder the shortcuts go in is removed on uninstall, as installer validation asks.
        Assert.Single(product.Descendants(wi + "Component").Single(Function(c) c.Attribute("Id").Value = "StartMenuShortcuts").Elements(wi + "RemoveFolder"))
        Assert.True(IO.File.Exists(Path.Combine(msi.MsiFile.DirectoryName, "eula.rtf")))

        ' candle compiles it, light links the MSI.
        Dim wixobj = Path.Combine(msi.MsiFile.DirectoryName, "Tool-1.2.3-full.wixobj")
        Assert.Equal({$"candle {Path.ChangeExtension(wixobj, ".wxs")} -out {wixobj} -ext WixUtilExtension -ext WixIisExtension",
                      $"light -ext WixUIExtension -ext WixUtilExtension -ext WixIisExtension {wixobj} -out {msi.MsiFile.FullName}"}, CommandLines)
        Assert.True(msi.MsiFile.Exists)
    End Sub

    <Fact>
    Public Sub CopyrightOfAnSdkProjectForNet48IsWrittenToTheProjectFile()
        Dim project As New VisualStudioProject(NewFile("src/Old/Old.csproj", "<Project Sdk=""Microsoft.NET.Sdk""><PropertyGroup>" &
            "<TargetFramework>net48</TargetFramework><Copyright>Copyright Acme 2020</Copyright></PropertyGroup></Project>"))
        project.Copyright = "Copyright Acme 2026"
        Assert.Equal("Copyright Acme 2026", project.Copyright)
    End Sub

    <Fact>
    Public Sub AssemblyCopyrightWithACommaAndAHyphenIsWrittenAndReadBack()
        Dim file = NewFile("src/Legacy/Legacy.vbproj", "<Project ToolsVersion=""15.0""><PropertyGroup><AssemblyName>Legacy</AssemblyName></PropertyGroup></Project>")
        NewFile("src/Legacy/My Project/AssemblyInfo.vb", "<Assembly: AssemblyCopyright(""Copyright Acme 2020"")>" & vbLf &
            "' <Assembly: AssemblyVersion(""1.0.*"")>" & vbLf & "<Assembly: AssemblyVersion(""1.0.0.0"")>" & vbLf)
        Dim project As New VisualStudioProject(file)
        project.Copyright = "Copyright Acme, 2020-2026"
        Assert.Equal("Copyright Acme, 2020-2026", project.Copyright)
        ' The template's commented-out version line is not read.
        Assert.Equal(New Version(1, 0, 0, 0), project.AssemblyVersion)
    End Sub

    <Fact>
    Public Sub LegacyProjectWithoutAssemblyInfoHasNoAssemblyValues()
        Dim project As New VisualStudioProject(NewFile("src/Bare/Bare.vbproj", "<Project ToolsVersion=""15.0""><PropertyGroup><AssemblyName>Bare</AssemblyName></PropertyGroup></Project>"))
        Assert.Null(project.Title)
        Assert.Null(project.Copyright)
        Assert.Null(project.AssemblyVersion)
        Assert.Empty(project.VisualStudioAssembly.AssemblyMetadata)
        ' With nowhere to write it, setting a value fails as a property not found.
        Assert.Throws(Of SydadexException)(Sub() project.Copyright = "Copyright Acme 2026")
    End Sub

    <Fact>
    Public Sub SignPushAndReleasifyCommands()
        Dim release = NewRelease(Of ReleaseProjectAction)(ReleaseMode.Squirrel, "Exe")
        release.IsInitialRelease = True
        Dim exe = NewFile("build/Tool/output/net10.0/Tool.exe", "exe")
        Dim package = NewFile("build/Tool/Tool.1.2.3.nupkg", "nupkg")
        Dim engine As New EngineContext

        engine.Execute(New SignAction(exe, Certificate))
        engine.Execute(New NugetPushAction(package, "https://nuget.example/v3/index.json"))
        Dim releasify As New SquirrelReleasifyAction(release)
        engine.Execute(releasify)

        Dim dir = release.ProjectBuildDirectory.FullName
        ' The signing parameters reach Squirrel as one argument, the certificate's name quoted inside it.
        Dim lines = CommandLines()
        Assert.Equal(4, lines.Count)
        Assert.Equal($"signtool sign /n {Certificate} /fd sha256 /tr {SignAction.TimestampServer} /td sha256 {exe.FullName}", lines(0))
        Assert.Equal($"signtool verify /pa {exe.FullName}", lines(1))
        Assert.Equal($"nuget push {package.FullName} -Source https://nuget.example/v3/index.json -NonInteractive", lines(2))
        Assert.Equal($"Squirrel --releasify {package.FullName} --releaseDir {Path.Combine(dir, "releasify")} --no-msi -n /n ""{Certificate}"" /fd sha256 /tr {SignAction.TimestampServer} /td sha256", lines(3))
        Assert.True(releasify.FullFile.Exists)
        Assert.Equal("SetupTool-1.2.3.exe", releasify.SetupFile.Name)
        Assert.True(releasify.SetupFile.Exists)
    End Sub

    <Fact>
    Public Sub AuditStepRecordsTheReleaseInTheDeployDatabaseOfTheEnvironment()
        Dim connection = Environment.GetEnvironmentVariable("SYDADEX_ODBC_CONNECTION")
        ' audit.Releases made by hand, its columns named as in AuditDatabase (quoted, as the Audit step writes them on PostgreSQL).
        Dim columns = "IdRelease serial,Name text,Version text,MajorVersion int,MinorVersion int,InitialVersion text,Date timestamp,StartDate timestamp," &
            "EndDate timestamp,ExpirationDate timestamp,ComputerName text,AmazonDirectory text,ReleaseMode text,FileName text,Length int,Uri text,Hash text," &
            "SetupName text,SetupUri text,IsInitialRelease boolean,Architecture32 boolean,ImmediateUpdate boolean,MachineWideMsi boolean,IsTesting boolean," &
            "EmergencyStop boolean"
        Using conn As New Data.Odbc.OdbcConnection(connection), cmd As New Data.Odbc.OdbcCommand("DROP SCHEMA IF EXISTS audit CASCADE; CREATE SCHEMA audit; " &
                $"CREATE TABLE audit.""Releases"" ({String.Join(", ", columns.Split(","c).Select(Function(c) """" & c.Replace(" ", """ ")))})", conn)
            conn.Open()
            cmd.ExecuteNonQuery()
        End Using
        ' The deploy database written as SydadexSerialize writes a data source, on a line of the machine's environment file.
        Dim documents = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments, Environment.SpecialFolderOption.DoNotVerify)
        Dim environmentFile = Path.Combine(documents, "GitHub", "TelviZo", "deploy", Environment.MachineName & ".enviroment.txt")
        IO.File.WriteAllText(environmentFile, "---" & vbLf & $"DeployDatabase=GENERIC (NAME 'deploy' CONNECTION STRING '{connection}' DIALECT Ansi)" &
                             IO.File.ReadAllText(environmentFile).Substring(3))
        Dim release = NewRelease(Of ReleaseProjectAction)(ReleaseMode.SydadexPackage)
        release.IsInitialRelease = True
        Process.Start(If(Environment.GetEnvironmentVariable("DOTNET_HOST_PATH"), "dotnet"), $"restore ""{release.ProjectFile.FullName}""").WaitForExit()

        Using services As New ReleaseServices
            services.NewBucket(release.Config.AmazonBucket) ' on moto_server, where the release uploads its package
            Dim engine As New EngineContext With {.AmazonKey = services.Key}
            ' The public folder and Firebase steps after the Audit step need the audit service (this machine, where nothing listens) and the Firebase CLI.
            services.Setting("SYDADEX_AUDIT_URL", "http://127.0.0.1:9/")
            Record.Exception(Sub() engine.Execute(release))
        End Using
        Dim audit As New Data.DataTable
        Using conn As New Data.Odbc.OdbcConnection(connection),
              cmd As New Data.Odbc.OdbcCommand("SELECT ""Name"", ""Version"", ""FileName"", ""Length"", ""Hash"" FROM audit.""Releases""", conn)
            conn.Open()
            audit.Load(cmd.ExecuteReader)
        End Using
        Dim package = New FileInfo(Path.Combine(Work.FullName, "build", "Tool", "releasify", "Tool-1.2.3-full.nupkg"))
        Dim hash = Convert.ToHexString(Security.Cryptography.SHA1.HashData(IO.File.ReadAllBytes(package.FullName)))
        Dim row = Assert.Single(audit.Rows.Cast(Of Data.DataRow))
        Assert.Equal({"Tool", "1.2.3", package.Name, CStr(package.Length), hash}, row.ItemArray.Select(Function(v) CStr(v)))
    End Sub

End Class

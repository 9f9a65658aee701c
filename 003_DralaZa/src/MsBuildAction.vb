' Compiles one release project for one target framework into an output folder, then verifies and
' prepares that folder. InvokeDeploy chooses the tool. Projects that are not .NET Core use msbuild
' with MsBuildParams, .NET Core web projects use "dotnet publish" with PublishParams, and other
' .NET Core projects use "dotnet build -f" plus MsBuildParams. OutDirectory is recomputed on each
' use and is shared by the build arguments, the existence checks and CopyAdditionalFiles, so all
' of them act on the same folder.
Imports ValmeZo
Imports Sydadex.Sql

Public Class MsBuildAction : Inherits DeployAction
    Private ReadOnly Release As ReleaseProjectAction
    Private ReadOnly TargetFramework As String
    Public Sub New(releaseAction As ReleaseProjectAction, target As String)
        Me.Release = releaseAction
        Me.TargetFramework = target
    End Sub
    Public ReadOnly Property Project As VisualStudioProject
        Get
            Return Me.Release.Project
        End Get
    End Property
    Protected Overrides Sub InvokeDeploy(engine As EngineContext)
        Dim p = Me.Project
        Dim outDirectory = Me.OutDirectory
        ' The folder is cleared first, so the checks after the build only see files this build
        ' produced.
        outDirectory.DeleteIfExists()

        If Not p.IsNetCore Then
            Me.DeployEnvironment.Msbuild.Start(Me.MsBuildParams(), engine)
        Else
            If p.IsWebProject Then
                Me.DeployEnvironment.Dotnet.Start({"publish"}.Concat(Me.PublishParams()), engine)
            Else
                Dim list As New List(Of String) From {"build"}
                list.Add($"-f {TargetFramework}".NoTranslate())
                list.AddRange(Me.MsBuildParams())
                Me.DeployEnvironment.Dotnet.Start(list, engine)
            End If
        End If

        ' Both the main assembly and each referenced assembly must be present in the output
        ' folder, or the step fails.
        If Not Me.Output.Exists Then Throw New IO.FileNotFoundException(String.Format(Language.Literals.ItDoesNotExistsTheFileParameterBetweenQuotes, Me.Output.FullName))
        For Each ProjectReference In p.AllReferences
            outDirectory.Combine(ProjectReference.AssembyFileName).VerifyExistence()
        Next
        Me.CopyAdditionalFiles()
    End Sub
    Private Sub CopyAdditionalFiles()
        ' The next check expects this call to have produced "<AssemblyName>.files" in the output
        ' folder.
        Me.OutDirectory.CreateContentDirectoryFile(Me.Release.AssemblyName, $"{Me.Release.Description} {Me.Release.Version?.ToString}")
        Dim seedFile = Me.OutDirectory.Combine(Me.Release.AssemblyName & ".files")
        If Not seedFile.Exists Then Throw New SydadexException(Language.Literals.TheContentSeedHasNotBeenCreated & " " & seedFile.Name)
        Dim updates = Me.OutDirectory.Combine("UPDATES")
        ' UpdateInfo is serialized and SqlSigned into an UPDATES file; VerifyExistence then
        ' confirms that the write left a file.
        updates.WriteText(Me.Release.UpdateInfo?.SydadexSerialize.SqlSigned)
        updates.VerifyExistence()
        Dim f = Me.Release.Config.NugetEULA
        If f IsNot Nothing AndAlso f.Exists Then f.CopyTo(Me.OutDirectory)

        ' Symbol files are deleted from all subfolders, matching the build arguments that turn
        ' debug symbols off.
        For Each d In Me.OutDirectory.GetFilesAllDirectories("*.pdb")
            d.Delete()
        Next
        ' Only dotnet tools get a DotnetToolSettings.xml, saved from the release's DotNetCliTool.
        If Me.Release.IsDotnetTool Then
            Dim file = Me.OutDirectory.Combine("DotnetToolSettings.xml")
            Me.Release.DotNetCliTool.Save(file)
        End If
    End Sub

    Public ReadOnly Property Platform As String
        Get
            ' This value feeds /p:Platform, so 32-bit releases build as x86 and all others as
            ' AnyCPU.
            Return If(Me.Release.Architecture32, "x86", "AnyCPU")
        End Get
    End Property
    Private Function UseDotnet() As Boolean
        Return Not Me.Project.IsNetFramework
    End Function
    Public Function Output() As IO.FileInfo
        Return Me.OutDirectory.Combine(Me.Project.AssembyFileName)
    End Function
    Public ReadOnly Property OutDirectory As IO.DirectoryInfo
        Get
            Dim directory = Me.Release.OutputDirectory
            ' An empty target uses the release folder itself, while "net6.0" gives
            ' <output>\net6.0.
            If Me.TargetFramework.IsNullOrEmpty Then Return directory
            Return directory.CombineDirectory(Me.TargetFramework)
        End Get
    End Property
    Private Function Executable() As IO.FileInfo
        Return If(Me.UseDotnet, Me.DeployEnvironment.Dotnet, Me.DeployEnvironment.Msbuild)
    End Function
    Public Overrides Function ShortDescription() As String
        Return $"MSBUILD ({Me.TargetFramework}): {Me.Project.File.Name}".NoTranslate()
    End Function
    Private Iterator Function PublishParams() As IEnumerable(Of String)
        Yield Me.Project.File.EntrecomillaDoble()
        Yield $"--output {Me.OutDirectory.FullName.EntrecomillaDoble()}".NoTranslate()
    End Function
    ''' <summary>
    ''' These arguments do a clean Release build with documentation, debug symbols and related
    ''' reference files turned off, and project references built too.
    ''' </summary>
    Private Iterator Function MsBuildParams() As IEnumerable(Of String)
        Yield Me.Release.Project.File.EntrecomillaDoble()
        Yield $"/p:OutDir=" & Me.OutDirectory.FullName.EntrecomillaDoble()
        Yield "/t:clean,build"
        Yield "/p:Configuration=Release"
        Yield $"/p:Platform={Me.Platform}"
        Yield "/p:AllowedReferenceRelatedFileExtensions=None"
        Yield "/p:DocumentationFile=''"
        Yield "/p:GenerateDocumentation=false"
        Yield "/p:BuildProjectReferences=true"
        Yield "/p:DebugSymbols=false"
        Yield "/p:DebugType=None"
    End Function
End Class
